''' <summary>
''' Ambient pressure and valve-coefficient relations the design-alert checks use.
''' </summary>
Module Hydraulics_Mod

    Friend Enum PressureAmbientLocationEnum
        UseElevation = 0
    End Enum

    ''' <summary>The ambient pressure (psia) at Elevation (feet), as SystemData.AmbientPressureVariation says.</summary>
    Friend Function GetPAmbientAt(ByVal Location As PressureAmbientLocationEnum, ByVal ObjType As Integer, ByVal ObjIndex As Integer, ByVal Elevation As Single, ByVal Reserved As Integer) As Single
        With SystemData
            Select Case .AmbientPressureVariation
                Case AmbientPressureVariationEnum.SubZeroDensity
                    Return .PAmbientPSIA - .AmbientPressSubZeroDenity_Lbm_p_ft3 * .Gravity * Elevation / 144.0F
                Case AmbientPressureVariationEnum.ConstantPressure
                    Return .PAmbientPSIA
                Case Else
                    Return CSng(.AmbientPressureTable.GetInterpolatedValueSolverUnits(Elevation, 1, True, 1, False, False, False))
            End Select
        End With
    End Function

    ''' <summary>The K factor of a valve with flow coefficient Cv on the pipe PipeIndex (K = 891 d^4 / Cv^2, d in inches).</summary>
    Friend Function K_From_Cv_Fathom(ByVal PipeIndex As Integer, ByVal Cv As Single) As Single
        If Cv <= 0 Then Return 0
        Dim DInches As Double = PipeObj(PipeIndex).IDFeet(diaChangeEnum.diaSolverReduced) * 12
        Return CSng(891 * DInches ^ 4 / Cv ^ 2)
    End Function

End Module

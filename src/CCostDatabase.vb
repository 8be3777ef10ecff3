''' <summary>
''' The pipe cost database's layout (COMPDATA.PipeCostDatabase): the names of its global cost
''' multipliers.
''' </summary>
Public Class CCostDatabase

    ''' <summary>The name of multiplier m (COMPDATA.globalmultEnum); WithCost adds " Cost".</summary>
    Public Function GetGlobalMultiplierHeader(ByVal m As Integer, ByVal WithCost As Boolean) As String
        Dim s As String
        Select Case m
            Case COMPDATA.globalmultEnum.globalmultMaterial : s = "Material"
            Case COMPDATA.globalmultEnum.globalmultInstallation : s = "Installation"
            Case COMPDATA.globalmultEnum.globalmultOperation : s = "Operation"
            Case COMPDATA.globalmultEnum.globalmultMaintenance : s = "Maintenance"
            Case Else : s = "Multiplier " & m
        End Select
        If WithCost Then s = s & " Cost"
        Return s
    End Function

End Class

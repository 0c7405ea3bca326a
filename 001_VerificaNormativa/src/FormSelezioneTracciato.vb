Imports Autodesk.Civil.DatabaseServices

Public Class FormSelezioneTracciato

    ''' <summary>
    ''' Adds the alignment's name to the list; the command then takes the alignment whose name is
    ''' chosen.
    ''' </summary>
    Public Function FormPopulateCombo(ByVal tracciato As Alignment) As Integer
        Return ComboTracciato.Items.Add(tracciato.Name)
    End Function

End Class

''' <summary>
''' Chooses one database from a list (LoadBDListFromExisting): OK hands back its file in
''' SelectedDBFilename. Only databases from the source level ShowStaticDBLevel on are listed.
''' </summary>
Friend Class DatabaseSelectionForm
    Inherits Form

    Friend DBLoadType As CDatabaseObject.dbcategoryEnum = CDatabaseObject.dbcategoryEnum.dbcategoryEngineering
    ''' <summary>
    ''' LoadBDListFromExisting compares against this with &gt;=, so it must be set before that call
    ''' and depends on the numeric order of the source types.
    ''' </summary>
    Friend ShowStaticDBLevel As CDatabaseObject.dbsourcetypeEnum = CDatabaseObject.dbsourcetypeEnum.dbsourcetypeInternal
    ''' <summary>
    ''' Only OK sets this, so it stays "" when the dialog is cancelled or the list is empty.
    ''' </summary>
    Friend SelectedDBFilename As String = ""

    Friend LST_Databases As New ListBox With {.Location = New Point(12, 12), .Size = New Size(420, 160), .IntegralHeight = False}
    Friend LBL_FileName As New Label With {.Location = New Point(12, 178), .Size = New Size(420, 32), .BorderStyle = BorderStyle.Fixed3D}
    Friend BTN_Browse As New Button With {.Text = "&Browse...", .Location = New Point(12, 218), .Size = New Size(90, 24)}
    ''' <summary>
    ''' Because its DialogResult is set, clicking OK runs BTN_OK_Click and also closes the dialog
    ''' with OK.
    ''' </summary>
    Friend WithEvents BTN_OK As New Button With {.Text = "OK", .Location = New Point(246, 218), .Size = New Size(90, 24), .DialogResult = DialogResult.OK}
    Friend BTN_Cancel As New Button With {.Text = "Cancel", .Location = New Point(342, 218), .Size = New Size(90, 24), .DialogResult = DialogResult.Cancel}
    ''' <summary>
    ''' Kept in step with the list's items, so Files(k) is the file of item k, which the handlers
    ''' rely on.
    ''' </summary>
    Private Files As New List(Of String)

    Public Sub New()
        Text = "Select Database"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(444, 254)
        Controls.AddRange(New Control() {LST_Databases, LBL_FileName, BTN_Browse, BTN_OK, BTN_Cancel})
        AcceptButton = BTN_OK
        CancelButton = BTN_Cancel
        AddHandler LST_Databases.SelectedIndexChanged, Sub() LBL_FileName.Text = If(LST_Databases.SelectedIndex < 0, "", Files(LST_Databases.SelectedIndex))
        ' A double-click on an entry acts as OK and also closes the dialog.
        AddHandler LST_Databases.DoubleClick, Sub() If LST_Databases.SelectedIndex >= 0 Then BTN_OK.PerformClick()
    End Sub

    ''' <summary>Lists the databases (1 to NumDBs) of these arrays that belong to ShowStaticDBLevel or later.</summary>
    Friend Sub LoadBDListFromExisting(ByVal NumDBs As Integer, ByVal FileNames() As String, ByVal Descriptions() As String, ByVal SourceTypes() As CDatabaseObject.dbsourcetypeEnum)
        LST_Databases.Items.Clear()
        Files.Clear()
        ' The arrays count from 1, and entries below ShowStaticDBLevel are skipped, so list
        ' positions need not match array positions.
        For i As Integer = 1 To NumDBs
            If SourceTypes(i) >= ShowStaticDBLevel Then
                LST_Databases.Items.Add(Descriptions(i))
                Files.Add(FileNames(i))
            End If
        Next
        ' The first entry is preselected, so OK returns a file whenever any database is listed.
        If Files.Count > 0 Then LST_Databases.SelectedIndex = 0
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        SelectedDBFilename = If(LST_Databases.SelectedIndex < 0, "", Files(LST_Databases.SelectedIndex))
    End Sub

End Class

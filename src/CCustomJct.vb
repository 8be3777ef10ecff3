''' <summary>
''' A compressor or fan from a database for the suggestion list: its type data (InternalJctObj)
''' and, per configuration, its curve points (Item(Config): column 1 head, 2 NPSH, 3 efficiency
''' against flow).
''' </summary>
Public Class CCustomJct

    Public JctType As Integer
    Public CustomName As String = ""
    Public DBSourceNum As Integer
    Public SourceFileName As String = ""
    Public InternalJctObj As New CJctPump
    Private mvarRawData(0) As CRawDataSet

    Public Sub InitializeJctType(Optional ByVal NewType As Integer = 17)
        InternalJctObj = New CJctPump
    End Sub

    ''' <summary>
    ''' Gives the compressor one empty curve data set (configuration 1).
    ''' </summary>
    Public Sub InitializeRawDataSet()
        ReDim mvarRawData(1)
        mvarRawData(1) = New CRawDataSet
    End Sub

    ''' <summary>
    ''' The curve points of configuration Config (Nothing when it has none).
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Config As Integer) As CRawDataSet
        Get
            If Config < 1 Or Config > UBound(mvarRawData) Then Return Nothing
            Return mvarRawData(Config)
        End Get
    End Property

    ''' <summary>
    ''' Finishes a compressor read from a database: notes the file it came from and gives every
    ''' configuration a curve data set.
    ''' </summary>
    Public Sub SetUpCustomData(ByVal HeadingFound As Integer, ByVal FileName As String)
        Dim i As Integer
        SourceFileName = FileName
        If UBound(mvarRawData) < InternalJctObj.NumConfigs Then ReDim Preserve mvarRawData(InternalJctObj.NumConfigs)
        For i = 1 To UBound(mvarRawData)
            If mvarRawData(i) Is Nothing Then mvarRawData(i) = New CRawDataSet
        Next i
    End Sub

End Class

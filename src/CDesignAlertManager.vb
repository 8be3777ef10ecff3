''' <summary>
''' The model's design alert sets (DesignAlertMgr): limits on output values that the output
''' highlights when crossed. A new model has none.
''' </summary>
Public Class CDesignAlertManager

    ''' <summary>One limit: the output parameter, minimum or maximum, its value and units.</summary>
    Public Class CDesignAlertParam
        Public Parameter As Integer
        Public MinMax As Integer
        Public Value As Double
        Public Units As String = ""
    End Class

    ''' <summary>A named set of limits for one kind of object.</summary>
    Public Class CDesignAlertSet
        Public SetID As Integer
        Public Name As String = ""
        Public DASetObjType As COMPDATA.objtypesEnum
        Public DesignAlertParam As New List(Of CDesignAlertParam) From {Nothing}

        Public ReadOnly Property NumDesignAlertParams() As Integer
            Get
                Return DesignAlertParam.Count - 1
            End Get
        End Property
    End Class

    Public DesignAlertSet As New List(Of CDesignAlertSet) From {Nothing}

    ''' <summary>The index of the set with the given ID (0 when none).</summary>
    Public Function GetDAIndexFromSetID(ByVal SetID As Integer) As Integer
        For i As Integer = 1 To DesignAlertSet.Count - 1
            If DesignAlertSet(i).SetID = SetID Then Return i
        Next
        Return 0
    End Function

    ''' <summary>
    ''' The output parameters an alert parameter is checked against: called with dof 0 it gives
    ''' their count in NumDOF; with dof 1..NumDOF the output ID, the stream side (0 none) and the
    ''' significant figures of that one. An alert parameter maps to the output parameter of the
    ''' same ID.
    ''' </summary>
    Public Sub GetCalcOutputParamIDFromAlertParam(ByVal ObjType As COMPDATA.objtypesEnum, ByVal AlertParam As Integer, ByVal dof As Integer, ByVal MinMax As Integer,
                                                  ByRef NumDOF As Integer, ByRef OutputParamID As Integer, ByRef StreamSide As Integer, ByRef Sigfig As Integer)
        NumDOF = 1
        StreamSide = 0
        Sigfig = 0
        If dof > 0 Then OutputParamID = AlertParam
    End Sub

    ''' <summary>Drops the sets' references to objects the model no longer has; sets hold no object lists here.</summary>
    Public Sub ReMapAllObjectsAndSets()
    End Sub

End Class

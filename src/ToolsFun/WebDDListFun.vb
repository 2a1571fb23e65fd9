Namespace Global.ToolsFun
    Public Class WebDDListFun

        ''' <summary>
        ''' Fills the list from the table's first (value) and second (text) columns. parFirstText adds a
        ''' blank first item with that text; parSelValue selects an item; parAppend keeps the items that
        ''' are there; parShowCode puts the code (after its year and ':') in front of each text.
        ''' </summary>
        Public Shared Sub SetItems(ByVal parDDL As DropDownList, ByVal parDT As DataTable, Optional ByVal parFirstText As String = Nothing, Optional ByVal parSelValue As String = Nothing, Optional ByVal parAppend As Boolean = False, Optional ByVal parShowCode As Boolean = False)
            If Not parAppend Then parDDL.Items.Clear()
            If parFirstText <> Nothing Then AddItem(parDDL.Items, "", parFirstText)
            For Each dr As DataRow In parDT.Rows
                Dim strCode As String = dr(0) & ""
                AddItem(parDDL.Items, strCode, If(parShowCode, Mid(strCode, strCode.IndexOf(":") + 2) & " ", "") & dr(1))
            Next
            If parSelValue <> Nothing Then parDDL.SelectedIndex = FindIdx(parDDL.Items, parSelValue)
        End Sub

        ''' <summary>The index of the item with that value (with that text when parByText), -1 when none.</summary>
        Public Shared Function FindIdx(ByVal parItems As ListItemCollection, ByVal parValue As String, Optional ByVal parByText As Boolean = False) As Integer
            For i As Integer = 0 To parItems.Count - 1
                If If(parByText, parItems(i).Text, parItems(i).Value) = parValue Then Return i
            Next
            Return -1
        End Function

        ''' <summary>Adds an item at parIdx, or at the end when parIdx is -1.</summary>
        Public Shared Sub AddItem(ByVal parItems As ListItemCollection, ByVal parValue As String, ByVal parText As String, Optional ByVal parIdx As Integer = -1)
            Dim li As New ListItem(parText, parValue)
            If parIdx < 0 Then parItems.Add(li) Else parItems.Insert(parIdx, li)
        End Sub

    End Class
End Namespace

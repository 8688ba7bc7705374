Imports CynoDor.Extensions

' CynoDor.Extensions (C#, 018_CynoDor/src/Extensions) as Visual Basic callers bind it.
Public Class Part000_ExtensionsTests

    <Fact>
    Public Sub VisualBasicCallForms_Bind()
        Dim table As New DataTable
        table.Columns.Add("Name")
        Dim row = table.Rows.Add(DBNull.Value)
        Dim field As Object = row("Name")
        ' Object values go through the class name; Visual Basic's IsDBNull/IsNumeric stay its own.
        Assert.True(ObjectExtensions.IsNull(field))
        Assert.Equal(4, ObjectExtensions.ConvertTo(Of Integer)("4", 0))
        Assert.True(IsDBNull(field))
        Assert.False(IsNumeric("x"))
        Assert.True(IsEqual("gcf", "GCF", True))
        ' Typed receivers take the extension form.
        row("Name") = "Ort"
        Assert.Equal("Ort", row.GetString("Name"))
        Assert.Equal(DayOfWeek.Friday, DayOfWeek.Monday.GetEnum(Of DayOfWeek)("friday"))
        Dim entries As New ArrayList
        entries.AddUnique("a;b")
        entries.AddUnique("a;b")
        Assert.Equal(1, entries.Count)
    End Sub

End Class

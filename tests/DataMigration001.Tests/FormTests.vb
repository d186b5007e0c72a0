Imports Xunit

Public Class FormTests
    Private Const Setup As String = "TPPSETUP", Prefix As String = "TPP"

    <Fact>
    Public Sub LoadItemsWithoutAPathAsksForTheFile()
        Using h As New Harness(Setup, Prefix)
            Assert.Equal({"Select Data Migration XL file"}, h.Load("btnLoad", ""))
            Assert.Equal(0, h.Grid("dgv").Rows.Count)
        End Using
    End Sub
End Class

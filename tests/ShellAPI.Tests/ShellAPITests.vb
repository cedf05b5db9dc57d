Imports GallaVio.Examples.VB.WinForms.ButtonBar
Imports Xunit

Public Class ShellAPITests

  <Fact>
  Public Sub ExtractIconGivesNothingForAMissingFile()
    Dim missing As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".txt")
    Assert.Null(ShellAPI.ExtractIcon(missing, True))
    Assert.Null(ShellAPI.ExtractIcon(missing, False))
  End Sub

End Class

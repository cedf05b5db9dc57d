Imports GallaVio.Examples.VB.WinForms.ButtonBar
Imports Xunit

Public Class ShellAPITests

  <Fact>
  Public Sub ExtractIconGivesNothingForAMissingFile()
    Dim missing As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".txt")
    ' The first call passes True and the second False, so the test expects Nothing for both icon
    ' sizes when the file does not exist.
    Assert.Null(ShellAPI.ExtractIcon(missing, True))
    Assert.Null(ShellAPI.ExtractIcon(missing, False))
  End Sub

  <Fact>
  Public Sub ExtractIconGivesABlankIconOfEachSizeForAnExistingFile()
    Dim file As String = System.IO.Path.GetTempFileName()
    Try
      Dim large As System.Drawing.Image = ShellAPI.ExtractIcon(file, True)
      Dim small As System.Drawing.Image = ShellAPI.ExtractIcon(file, False)
      ' True is expected to give a 32 by 32 image and False a 16 by 16 one.
      Assert.Equal(New System.Drawing.Size(32, 32), large.Size)
      Assert.Equal(New System.Drawing.Size(16, 16), small.Size)
      ' A zero alpha at the centre pixel (16, 16) means the large icon for an empty file is
      ' expected to be fully transparent there.
      Assert.Equal(0, CType(large, System.Drawing.Bitmap).GetPixel(16, 16).A)
    Finally
      System.IO.File.Delete(file)
    End Try
  End Sub

  <Fact>
  Public Sub BrowseForFolderPicksTheCurrentFolderAndShowFilePropertiesRuns()
    Dim before As String = Environment.CurrentDirectory
    Dim folder As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString())
    System.IO.Directory.CreateDirectory(folder)
    Using owner As New System.Windows.Forms.Form()
      Try
        Environment.CurrentDirectory = folder
        ' Passes only if the returned path equals the current directory set just above.
        Assert.Equal(folder, ShellAPI.BrowseForFolder("Pick a folder", owner))
        System.IO.File.WriteAllText(System.IO.Path.Combine(folder, "a.txt"), "a")
        ' Nothing is asserted here; the test only requires that the call returns without throwing.
        ShellAPI.ShowFileProperties(System.IO.Path.Combine(folder, "a.txt"), owner.Handle)
      Finally
        ' The current directory is restored before the folder is deleted, because Windows will not
        ' remove a process's current directory.
        Environment.CurrentDirectory = before
        System.IO.Directory.Delete(folder, True)
      End Try
    End Using
  End Sub

End Class

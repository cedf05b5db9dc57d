' Wraps three Windows shell features for a WinForms app: opening a file's Properties dialog,
' drawing a file's shell icon into a bitmap, and showing the folder picker. Each public shared
' method fills a structure whose field order mirrors the native one, calls shell32 through a
' Declare, and turns the result into a managed value. Window and list handles pass as 32-bit
' Integers, taken from IntPtr with ToInt32. No state is shared between calls.
Imports System.Runtime.InteropServices

Public Class ShellAPI

#Region "API Constants"
  Private Const SEE_MASK_INVOKEIDLIST As Short = &HC
  Private Const SEE_MASK_NOCLOSEPROCESS As Short = &H40
  Private Const SEE_MASK_FLAG_NO_UI As Short = &H400

  Private Const FO_DELETE As Short = &H3
  Private Const FOF_ALLOWUNDO As Short = &H40
  Private Const MAX_PATH As Short = 260

  Private Const SHGFI_DISPLAYNAME = &H200
  Private Const SHGFI_EXETYPE = &H2000
  Private Const SHGFI_SYSICONINDEX = &H4000
  Private Const SHGFI_LARGEICON = &H0   '/* get large icon */
  Private Const SHGFI_SMALLICON = &H1   '/* get small icon */
  Private Const SHGFI_SHELLICONSIZE = &H4
  Private Const SHGFI_TYPENAME = &H400

  Private Const ILD_TRANSPARENT = &H1
  ''' <summary>
  ''' SHGFI_LARGEICON is zero, so the large-icon request is just these flags, and the small-icon
  ''' request adds SHGFI_SMALLICON.
  ''' </summary>
  Private Const BASIC_SHGFI_FLAGS = SHGFI_TYPENAME Or SHGFI_SHELLICONSIZE Or SHGFI_SYSICONINDEX Or SHGFI_DISPLAYNAME Or SHGFI_EXETYPE Or SHGFI_LARGEICON	'/* get icon */
#End Region


#Region " API Declariations & structures "
  Private Declare Function SHGetFileInfoA Lib "shell32.dll" (ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, ByVal cbSizeFileInfo As Integer, ByVal uFlags As Integer) As Integer

  ''' <summary>
  ''' Field order and the fixed string lengths of 260 and 80 characters must match the native
  ''' layout, because Marshal.SizeOf of this structure is passed as the buffer size.
  ''' </summary>
  <StructLayout(LayoutKind.Sequential)> _
  Public Structure SHFILEINFO
    Dim IconHandle As Integer
    Dim IconSysIndex As Integer
    Dim Attributes As Integer
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH)> Dim DisplayName As String
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> Dim TypeName As String
  End Structure

  Private Declare Function ImageList_Draw Lib "comctl32.dll" (ByVal hIml As Integer, ByVal i As Integer, ByVal hdcDest As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal flags As Integer) As Integer

  <StructLayout(LayoutKind.Sequential)> _
  Private Structure SHELLEXECUTEINFO
    Dim cbSize As Integer
    Dim fMask As Integer
    Dim hWnd As Integer
    Dim lpVerb As String
    Dim lpFile As String
    Dim lpParameters As String
    Dim lpDirectory As String
    Dim nShow As Integer
    Dim hInstApp As Integer
    Dim lpIDList As Integer
    Dim lpClass As String
    Dim hkeyClass As Integer
    Dim dwHotKey As Integer
    Dim hIcon As Integer
    Dim hProcess As Integer
  End Structure

  Private Declare Function ShellExecuteEx Lib "shell32.dll" (ByRef sei As SHELLEXECUTEINFO) As Integer

  Private Declare Function lstrcat Lib "kernel32" Alias "lstrcatA" (ByVal lpString1 As String, ByVal lpString2 As String) As Integer

  Private Declare Function SHBrowseForFolder Lib "shell32" (ByRef lpbi As BROWSEINFO) As Integer

  Private Declare Function SHGetPathFromIDList Lib "shell32" (ByVal pidList As Integer, ByVal lpBuffer As String) As Integer

  Private Declare Sub CoTaskMemFree Lib "ole32.dll" (ByVal hMem As Integer)

  Structure BROWSEINFO
    Dim hwndOwner As Integer
    Dim pidlRoot As Integer
    Dim pszDisplayName As Integer
    Dim lpszTitle As String
    Dim ulFlags As Integer
    Dim lpfnCallback As Integer
    Dim lParam As Integer
    Dim iImage As Integer
  End Structure

#End Region

  Public Shared Sub ShowFileProperties(ByVal filePath As String, ByVal ownerHwnd As IntPtr)
    Dim si As New SHELLEXECUTEINFO
    si.cbSize = Marshal.SizeOf(si)
    ' INVOKEIDLIST lets the "properties" verb open the shell's Properties dialog instead of
    ' starting a program, and FLAG_NO_UI keeps the shell from showing its own error dialogs.
    si.fMask = SEE_MASK_INVOKEIDLIST Or SEE_MASK_FLAG_NO_UI Or SEE_MASK_NOCLOSEPROCESS
    si.hWnd = ownerHwnd.ToInt32()
    si.lpVerb = "properties"
    si.lpFile = filePath
    si.lpParameters = Chr(0)
    si.lpDirectory = Chr(0)
    si.nShow = 0
    si.hInstApp = 0
    si.lpIDList = 0
    ShellExecuteEx(si)
  End Sub

  ''' <summary>
  ''' Returns Nothing when the lookup fails or an exception is thrown before the bitmap is created.
  ''' </summary>
  Public Shared Function ExtractIcon(ByVal filePath As String, ByVal getLargeIcon As Boolean) As System.Drawing.Image
    Dim imageListHandle As Integer = 0
    Dim iconSize As Short = 0
    Dim shellFileInfo As New SHFILEINFO
    Dim icoReturn As System.Drawing.Image = Nothing
    Try
      If getLargeIcon Then
        iconSize = 32 'SHIL_LARGE
        ' With SHGFI_SYSICONINDEX set, the return value is the system image list handle.
        imageListHandle = SHGetFileInfoA(filePath, 0, shellFileInfo, Marshal.SizeOf(shellFileInfo), BASIC_SHGFI_FLAGS)
      Else
        iconSize = 16 '= SHIL_SMALL	
        imageListHandle = SHGetFileInfoA(filePath, 0, shellFileInfo, Marshal.SizeOf(shellFileInfo), BASIC_SHGFI_FLAGS Or SHGFI_SMALLICON)
      End If
      ' SHGetFileInfoA returns 0 when the lookup fails, so a failed lookup returns Nothing.
      If imageListHandle <> 0 Then
        ' A new bitmap starts fully transparent, and ILD_TRANSPARENT draws the icon over it
        ' without filling the background. For example, getLargeIcon False yields a 16 by 16 image.
        icoReturn = New System.Drawing.Bitmap(iconSize, iconSize)
        Dim graphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(icoReturn)
        Dim hdc As IntPtr = graphics.GetHdc
        ' The image list handle and IconSysIndex both come from the SHGetFileInfoA call above, so
        ' the index is only valid for that list.
        ImageList_Draw(imageListHandle, shellFileInfo.IconSysIndex, hdc.ToInt32, 0, 0, ILD_TRANSPARENT)
        ' The device context must be released before the Graphics is disposed or the bitmap is
        ' used elsewhere.
        graphics.ReleaseHdc(hdc)
        graphics.Dispose()
      End If
    Catch
    End Try
    ' The empty Catch swallows errors, so a failure after the bitmap is created returns that
    ' bitmap as drawn so far.
    Return icoReturn
  End Function

  Public Shared Function BrowseForFolder(ByVal title As String, ByVal owner As Form) As String
    Dim bi As BROWSEINFO
    Dim pidl As Integer
    Dim path As String
    bi.hwndOwner = owner.Handle.ToInt32()
    ' Marshalled as an ANSI string that lives for the whole SHBrowseForFolder call.
    bi.lpszTitle = title
    bi.ulFlags = &H1
    pidl = SHBrowseForFolder(bi)
    If (pidl <> 0) Then
      Dim pos As Integer
      ' SHGetPathFromIDList writes into this preallocated buffer of MAX_PATH null characters.
      path = New String(Chr(0), MAX_PATH)
      SHGetPathFromIDList(pidl, path)
      ' The shell allocates the item ID list, and it is freed only after the path has been read
      ' from it.
      CoTaskMemFree(pidl)
      ' Trims the string at the first null. For example, "C:\Temp" followed by nulls gives pos 8,
      ' and Left keeps 7 characters.
      pos = InStr(path, Chr(0))
      If (pos > 0) Then
        path = Left(path, pos - 1)
      End If
    End If
    ' If the dialog is cancelled, pidl is 0 and path keeps its default Nothing.
    Return path
  End Function

End Class

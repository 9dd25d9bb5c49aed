' Holds the application's shared state and helpers. Main starts the main form only when at least
' one printer is installed; otherwise it shows an error box and returns without starting a message
' loop. The default path, colour profile and thumbnail options live in module-level fields. The
' Save/Load pairs persist these fields as single-element XML files in the executable's folder.
' LoadThumbSettings falls back to LoadDefaultThumbSettings on any read or parse error, so a
' missing or malformed thumbnail file still leaves usable values. The user32 and shell32
' declarations support bitmap menu icons and native shell file operations.
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Xml

Module Globals
    ''' <summary>
    ''' Bit flags for SHFILEOPSTRUCT.fFlags, using the shell's FOF_ values, so they can be combined
    ''' with Or.
    ''' </summary>
    Public Enum FileOperationFlags
        FOF_MULTIDESTFILES = &H1
        FOF_SILENT = &H4
        FOF_RENAMEONCOLLISION = &H8
    End Enum 'FileOperationFlags

    ''' <summary>
    ''' Operation codes for SHFILEOPSTRUCT.wFunc, using the shell's FO_ values.
    ''' </summary>
    Public Enum FileOperation
        FO_MOVE = &H1
        FO_COPY = &H2
        FO_DELETE = &H3
        FO_RENAME = &H4
    End Enum 'FileOperation


    ''' <summary>
    ''' Sequential Unicode layout lets the structure marshal field by field to SHFileOperation. The
    ''' shell API reads pFrom and pTo as double-null-terminated path lists, which the caller must
    ''' build.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure SHFILEOPSTRUCT
        Public hwnd As IntPtr
        Public wFunc As Int32
        Public pFrom As IntPtr
        Public pTo As IntPtr
        ''' <summary>
        ''' Sixteen bits, matching the width of the shell's flag word.
        ''' </summary>
        Public fFlags As Int16
        Public fAnyOperationsAborted As Int32
        Public hNameMappings As IntPtr
        <MarshalAs(UnmanagedType.LPWStr)> Public lpszProgressTitle As String
    End Structure 'SHFILEOPSTRUCT
    ''' <summary>
    ''' Replaced by LoadSettings only when the settings element carries a path attribute.
    ''' </summary>
    Public DefPath As String
    ''' <summary>
    ''' Stays Nothing until a non-empty icc_profile is loaded; SaveSettings leaves the attribute out
    ''' while it is Nothing.
    ''' </summary>
    Public DefProfile As String = Nothing
    Public ThumbnailHeight As Integer
    Public ThumbnailWidth As Integer
    Public ThumbSpace As Integer
    Public MediumThumbnails As Boolean
    Public LargeThumbnails As Boolean
    Public SmallThumbnails As Boolean
    Public ThumbLabel As Boolean
    Private Message As String = "This application requires a Printer; no printer has been detected"
    Private Caption As String = "Error"
    Private Result As DialogResult
    Private Buttons As Integer = MessageBoxButtons.OK
    ''' <summary>
    ''' Tells SetMenuItemBitmaps that its position argument is an index within the parent menu, not
    ''' a command ID.
    ''' </summary>
    Public Const MF_BYPOSITION As Integer = &H400

    <STAThread()> _
    Sub Main()
        Dim NumPrinters As Integer = PrinterSettings.InstalledPrinters.Count()
        'Check If there Is a Printer installed.. If so start the application
        If NumPrinters > 0 Then
            Application.Run(New frmMain)
        Else 'If there is no printer installed exit the application with a message.  
            ' The new about form serves only as the owner of the message box, and the
            ' application's message loop is never started on this path.
            Result = MessageBox.Show(New frmAbout(), Message, Caption, DirectCast(Buttons, System.Windows.Forms.MessageBoxButtons), MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            If (Result = DialogResult.OK) Then
                Application.Exit()
            End If
        End If
    End Sub 'Sub Main


    ''' <summary>
    ''' Returns the lower-cased text after the last dot, so "C:\a\Photo.JPG" gives "jpg"; a path
    ''' with no dot gives an empty string.
    ''' </summary>
    Function GetExt(ByVal path As String) As String
        Dim i As Integer
        i = path.LastIndexOf(".")
        If i < 0 Then Return "" Else Return path.Substring(i + 1).ToLower
    End Function 'GetExt
    Declare Function GetMenu Lib "user32" (ByVal hwnd As IntPtr) As IntPtr
    Declare Function GetSubMenu Lib "user32" (ByVal hMenu As IntPtr, ByVal nPos As Integer) As IntPtr
    Declare Function GetMenuItemID Lib "user32" (ByVal hMenu As IntPtr, ByVal nPos As Integer) As IntPtr
    Declare Function SetMenuItemBitmaps Lib "user32" Alias "SetMenuItemBitmaps" (ByVal hMenu As IntPtr, ByVal nPosition As IntPtr, ByVal wFlags As Integer, ByVal hBitmapUnchecked As IntPtr, ByVal hBitmapChecked As IntPtr) As Integer
    Declare Auto Function SHFileOperation Lib "shell32.dll" (ByRef lpFileOp As SHFILEOPSTRUCT) As Int32

    ''' <summary>
    ''' Makes the colour of the top-left pixel transparent. It then attaches one GDI bitmap handle
    ''' as both the unchecked and the checked image of the item at src.Index in its parent menu.
    ''' </summary>
    Public Sub SetMnuIcon(ByVal src As MenuItem, ByVal img As Image)
        Dim b As Bitmap = New Bitmap(img)
        b.MakeTransparent(b.GetPixel(0, 0))
        Dim hb As IntPtr = b.GetHbitmap
        SetMenuItemBitmaps(src.Parent.Handle, New IntPtr(src.Index), MF_BYPOSITION, hb, hb)
    End Sub

    ''' <summary>
    ''' Writes one UTF-16 "settings" element holding the path and, when set, icc_profile. Any
    ''' exception closes the writer and returns False without showing a message.
    ''' </summary>
    Function SaveSettings() As Boolean
        Dim xWr As XmlTextWriter = Nothing
        Try
            xWr = New XmlTextWriter(Application.StartupPath + "\lsezp.xml", Encoding.Unicode)
            xWr.Indentation = 2
            xWr.Formatting = Formatting.Indented
            xWr.WriteStartElement("settings")
            xWr.WriteAttributeString("path", DefPath)
            If DefProfile Is Nothing = False Then xWr.WriteAttributeString("icc_profile", DefProfile)
            xWr.WriteEndElement()
            xWr.Close()
        Catch e As Exception
            If xWr Is Nothing = False Then xWr.Close()
            SaveSettings = False
            Exit Function
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Handles each "settings" start element in the file. A missing file or bad XML makes it return
    ''' False, and fields assigned before the failure keep their new values.
    ''' </summary>
    Function LoadSettings() As Boolean
        Dim xRd As XmlTextReader = Nothing
        Try
            xRd = New XmlTextReader(Application.StartupPath + "\lsezp.xml")
            While xRd.Read = True
                If xRd.IsStartElement("settings") Then
                    Dim tmp As String = xRd.GetAttribute("path")
                    If Not tmp Is Nothing Then DefPath = tmp
                    tmp = xRd.GetAttribute("icc_profile")
                    ' An empty icc_profile is ignored, so DefProfile keeps its earlier value.
                    If Not (tmp Is Nothing) And Not (tmp = "") Then DefProfile = tmp
                End If
            End While
            xRd.Close()
        Catch e As Exception
            If Not xRd Is Nothing Then xRd.Close()
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Boolean.ToString writes "True"/"False", which LoadThumbSettings compares case-insensitively
    ''' with "true". Unlike SaveSettings, a failure here shows an error box before returning False.
    ''' </summary>
    Function SaveThumbSettings() As Boolean
        Dim xWr As XmlTextWriter = Nothing
        Try
            xWr = New XmlTextWriter(Application.StartupPath + "\lsezpt.xml", Encoding.ASCII)
            xWr.Indentation = 2
            xWr.Formatting = Formatting.Indented
            xWr.WriteStartElement("thumbnails")
            xWr.WriteAttributeString("width", ThumbnailWidth.ToString)
            xWr.WriteAttributeString("height", ThumbnailHeight.ToString)
            xWr.WriteAttributeString("space", ThumbSpace.ToString)
            xWr.WriteAttributeString("small_thumb", SmallThumbnails.ToString)
            xWr.WriteAttributeString("medium_thumb", MediumThumbnails.ToString)
            xWr.WriteAttributeString("large_thumb", LargeThumbnails.ToString)
            xWr.WriteAttributeString("show_label", ThumbLabel.ToString)
            xWr.WriteEndElement()
            xWr.Close()
        Catch e As Exception
            If xWr Is Nothing = False Then xWr.Close()
            MessageBox.Show("Error saving your thumbnail settings!", "Ez-PicPrint", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return False
        End Try
        Return True
    End Function

    Function LoadThumbSettings() As Boolean
        Dim xRd As XmlTextReader = Nothing
        Try
            xRd = New XmlTextReader(Application.StartupPath + "\lsezpt.xml")
            While xRd.Read = True
                If xRd.IsStartElement("thumbnails") Then
                    ' Integer.Parse throws on a missing or non-numeric attribute. That jumps to
                    ' the Catch, which resets every thumbnail field to its default.
                    ThumbnailWidth = Integer.Parse(xRd.GetAttribute("width"))
                    ThumbnailHeight = Integer.Parse(xRd.GetAttribute("height"))
                    ThumbSpace = Integer.Parse(xRd.GetAttribute("space"))
                    ' Any value other than "true" in any letter case, including a missing
                    ' attribute, reads as False.
                    SmallThumbnails = String.Compare(xRd.GetAttribute("small_thumb"), "true", True) = 0
                    MediumThumbnails = String.Compare(xRd.GetAttribute("medium_thumb"), "true", True) = 0
                    LargeThumbnails = String.Compare(xRd.GetAttribute("large_thumb"), "true", True) = 0
                    ThumbLabel = String.Compare(xRd.GetAttribute("show_label"), "true", True) = 0
                End If
            End While
            xRd.Close()
        Catch e As Exception
            If xRd Is Nothing = False Then xRd.Close()
            LoadDefaultThumbSettings()
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Defaults are medium 80x80 thumbnails, 10 pixels apart, with labels shown.
    ''' </summary>
    Sub LoadDefaultThumbSettings()
        ThumbnailHeight = 80
        ThumbnailWidth = 80
        ThumbSpace = 10
        ThumbSpace = 10
        MediumThumbnails = True
        LargeThumbnails = False
        SmallThumbnails = False
        ThumbLabel = True
    End Sub

    ''' <summary>
    ''' Linear scan that returns True at the first element equal to item under VB string equality;
    ''' an empty array returns False.
    ''' </summary>
    Function ContainsString(ByVal array() As String, ByVal item As String) As Boolean
        Dim i As Integer
        For i = 0 To array.Length - 1
            If array(i) = item Then Return True
        Next
        Return False
    End Function

End Module

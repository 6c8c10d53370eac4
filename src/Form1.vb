' A Windows form that opens a range of numbered web addresses in the default handler and pulls
' icons from files through shell32 and user32 calls. On load it picks message strings by culture,
' then ends the process if the executable was renamed or another copy is running, and finally
' takes its window icon from its own executable. Button1 replaces the "(number)" placeholder in
' TextBox1 with each integer from num1 to num2 and starts each resulting address. The two numeric
' boxes adjust each other so that num1 stays below num2.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Public Class Form1
    Public Const SHGFI_ICON As UInteger = &H100
    'ICON SIZE
    Public Enum IconSize As UInteger
        'LARGE ICON
        SHGFI_LARGEICON = &H0
        'SMALL ICON
        SHGFI_SMALLICON = &H1
    End Enum

    'SHFILEINFO
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)>
    Structure SHFILEINFO
        Public hIcon As IntPtr ' : icon
        Public iIcon As Integer ' : icoIndex
        Public dwAttributes As UInteger ' SFGAO_ flags
        ''' <summary>
        ''' The fixed lengths of 260 and 80 characters match the inline character arrays of the
        ''' shell structure, so Marshal.SizeOf gives the size that SHGetFileInfo expects.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)>
        Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)>
        Public szTypeName As String
    End Structure
    ''' <summary>
    ''' This is the file name, without extension, that the executable must have, and the process
    ''' name counted by isRunningExit.
    ''' </summary>
    Dim exe_name As String = "DorbeTra"


    Declare Auto Function ExtractAssociatedIcon Lib "shell32" (ByVal hInst As IntPtr, ByVal path As String, ByRef index As Integer) As IntPtr

    Declare Auto Function DestroyIcon Lib "user32" (ByVal hIcon As IntPtr) As Boolean

    <DllImport("shell32.dll", CharSet:=CharSet.Auto)>
    Public Shared Function SHGetFileInfo(ByVal pszPath As String, ByVal dwFileAttributes As UInteger, ByRef psfi As SHFILEINFO, ByVal cbFileInfo As UInteger, ByVal uFlags As UInteger) As IntPtr
    End Function

    ' Returns the icon for the given path and index. Throws exception on error
    Public Shared Function ExtractIcon(ByVal path As String, Optional ByVal index As Integer = 0) As Icon
        ' IntPtr.Zero is passed as the module handle, and index is passed ByRef, so the native
        ' call may rewrite the caller's copy of it.
        Dim hIcon As IntPtr = ExtractAssociatedIcon(IntPtr.Zero, path, index)
        If (hIcon = IntPtr.Zero) Then
            Throw New Win32Exception(Marshal.GetLastWin32Error())
        End If

        Dim clonedIcon As Icon = Nothing
        Using icon As Icon = Icon.FromHandle(hIcon)
            ' Clone runs before DestroyIcon, so the native handle is released only after the
            ' managed copy has been made.
            clonedIcon = icon.Clone()

            DestroyIcon(hIcon)
        End Using

        Return clonedIcon
    End Function

    'GET ICON
    Private Shared Function GetIcon(fileName As String, flags As IconSize) As Icon
        Dim shinfo = New SHFILEINFO
        Dim ret As Icon
        'ICON GET
        SHGetFileInfo(fileName, 0, shinfo, Marshal.SizeOf(shinfo), SHGFI_ICON Or flags)

        ' The flags combine SHGFI_ICON with the size value: 0 requests the large icon and 1 the
        ' small one. The return value of SHGetFileInfo is not checked.
        ret = Icon.FromHandle(shinfo.hIcon).Clone()
        DestroyIcon(shinfo.hIcon)
        Return ret
    End Function

    ' 이 선언문은 Win32 API를 사용합니다.
    ' nIndex 의 값을 '-1' 로 선언하면 해당 라이브러리에서 사용가능 한 아이콘의 총 개수를 반환
    ' '0' 이상으로 선언하면 해당 index 에 해당하는 Icon 정보를 반환
    ' "shell32.dll" 은 C:\Windows\System32\shell32.dll에 매핑 됨
    <System.Runtime.InteropServices.DllImportAttribute("Shell32.dll", EntryPoint:="ExtractIconExW", CharSet:=CharSet.Unicode, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)>
    Private Shared Function ExtractIconEx(ByVal sFile As String, ByVal iIndex As Integer, <Out()> ByRef piLargeVersion As IntPtr, <Out()> ByRef piSmallVersion As IntPtr, ByVal amountIcons As Integer) As Integer
    End Function

    'Icon파일 추출 매소드
    Public Shared Function Extract_Icon(ByVal file As String, ByVal number As Integer, ByVal largeIcon As Boolean) As Icon
        Dim hLargeIcon, hSmallIcon As IntPtr

        ' reads the actual icons from the handle
        ExtractIconEx(file, number, hLargeIcon, hSmallIcon, 1)

        Try
            Select Case largeIcon
                'returns the large icon
                Case True
                    Return Icon.FromHandle(hLargeIcon).Clone()
                ' returns the small icon
                Case Else
                    Return Icon.FromHandle(hSmallIcon).Clone()
            End Select
        Catch
            ' Any exception from FromHandle or Clone is turned into Nothing. The Finally block
            ' still runs on this path, and on both Return paths.
            Return Nothing
        Finally
            ' Both handles are freed; the clone stays usable, as in ExtractIcon.
            DestroyIcon(hLargeIcon)
            DestroyIcon(hSmallIcon)
        End Try
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        If TextBox1.Text.Contains("http://") Or TextBox1.Text.Contains("https://") Then
            ' The comparison is strict, so equal values show "Error". The pair of ValueChanged
            ' handlers keeps the two values apart.
            If num1.Value < num2.Value Then

                Dim mMatch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(TextBox1.Text, "\(number\)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ' If the placeholder is missing, nothing is opened and no message is shown.
                If mMatch.Success = True Then

                    Dim num1_int As Integer = Convert.ToInt32(num1.Value)
                    Dim num2_int As Integer = Convert.ToInt32(num2.Value)
                    For count As Integer = num1_int To num2_int
                        Process.Start(System.Text.RegularExpressions.Regex.Replace(TextBox1.Text, "\(number\)", count.ToString, System.Text.RegularExpressions.RegexOptions.IgnoreCase))
                    Next

                End If

            Else
                MsgBox("Error")
            End If
        Else
            MsgBox("Url Error")
        End If

    End Sub
    ''' <summary>
    ''' These message strings are filled only by language(), so they stay Nothing until that method
    ''' has run.
    ''' </summary>
    Dim lng_EnableStartup As String
    Dim lng_notSupportOS As String
    Dim lng_homepage As String
    Dim lng_paypal As String
    Dim lng_processisrunning As String
    Dim lng_exit As String
    Dim lng_isadmin As String
    Dim lng_filenamechk As String
    Dim lng_pressoktoext As String
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' language() must run first, because both exit checks display these strings.
        language()
        isNotFileNameExit()
        isRunningExit()

        ' The window icon is taken from the running executable at index 0. If extraction fails,
        ' the Win32Exception is thrown out of Load.
        Me.Icon = ExtractIcon(Application.ExecutablePath, 0)

        Label3.Text = "URL주소 (number) 변수 필수" & vbNewLine & vbNewLine &
"http://testasdf.com/(number)"

        TextBox1.Text = "http://testasdf.com/(number)"
    End Sub

    Private Sub isNotFileNameExit()
        Dim fileName As String = System.IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath).ToLower
        ' Both sides are lower-cased, so "dorbetra.exe" passes.
        If fileName <> exe_name.ToLower Then
            MessageBox.Show(lng_filenamechk + exe_name, exe_name, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            MsgBox(lng_pressoktoext)
            Environment.Exit(-1)
        End If
    End Sub
    Private Sub isRunningExit()
        Dim processList As Process()
        processList = Process.GetProcessesByName(exe_name)

        ' The result includes the current process, so a count above 1 means another copy is
        ' already running.
        If processList.Length > 1 Then
            MsgBox(lng_processisrunning)
            Environment.Exit(-1)
        End If
    End Sub
    Private Sub language()
        ' Only an exact "ko-KR" culture name gets Korean text. Every other culture, including
        ' other Korean ones, gets English.
        If System.Globalization.CultureInfo.CurrentCulture.Name = "ko-KR" Then
            lng_EnableStartup = "부팅시 시작 프로그램에 등록"
            lng_homepage = "홈페이지로 이동"
            lng_paypal = "페이팔로 기부하기"
            lng_exit = "프로그램 종료"
            lng_processisrunning = "프로그램이 실행중입니다.."
            lng_isadmin = "마우스 우클릭해서 관리자 권한으로 실행하세요."
            lng_filenamechk = "파일명은 변경하지 마세요. 원래의 파일명으로 사용하세요." & vbNewLine & vbNewLine
            lng_pressoktoext = "확인을 누르면 프로그램을 종료합니다."
            lng_notSupportOS = "윈도우 10 운영체제만 지원합니다."

        Else
            lng_EnableStartup = "Enable Windows Startup"
            lng_homepage = "Soltezo.com"
            lng_paypal = "Donate via Paypal"
            lng_exit = "Exit"
            lng_processisrunning = "Process is Already Running..."
            lng_isadmin = "Run as Administrator..."
            lng_filenamechk = "Unknown FileName, Use "
            lng_pressoktoext = "Press OK to exit."
            lng_notSupportOS = "This Operating system is not supported, Use Windows 10."
        End If
    End Sub

    Private Sub num1_ValueChanged(sender As Object, e As EventArgs) Handles num1.ValueChanged
        If num1.Value > num2.Value Then
            ' For example, with num2 = 5 and num1 raised to 7, num2 becomes 8, or num2.Maximum if
            ' that is lower. The resulting num2 event sees num2 not below num1 and changes
            ' nothing.
            num2.Value = Math.Min(num1.Value + 1, num2.Maximum)
        End If
    End Sub

    Private Sub num2_ValueChanged(sender As Object, e As EventArgs) Handles num2.ValueChanged
        If num2.Value < num1.Value Then
            ' Setting num1 raises num1_ValueChanged, which finds num1 below num2 and leaves num2
            ' alone.
            num1.Value = num2.Value - 1
        End If
    End Sub
End Class

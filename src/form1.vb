' Fills a window with one solid color at a time through Direct3D, cycling through four levels
' (Start, OD, Target, ODL) read from Setting.ini, and reloads them whenever that file's write time
' changes. The window position and size come from Settinglo.ini at load. The button saves them
' back there and then starts a new process. The constructor sets sPath, Load sizes the form and
' then creates the device and the shared six-vertex buffer, and Shown runs an endless draw loop on
' the UI thread. Each vertex builder overwrites that one buffer, so each builder must be followed
' by draw_me before the next one runs.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Public Class form1
    Dim sInputInifile As String
    ''' <summary>
    ''' Win32 copies the value into the caller's preallocated string buffer and returns the number
    ''' of characters copied, or the default when the key or section is missing.
    ''' </summary>
    Public Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal AppName As String, _
    ByVal KeyName As String, _
    ByVal keydefault As String, _
    ByVal ReturnString As String, _
    ByVal NumBytes As Integer, _
    ByVal FileName As String) As Integer
    Public Declare Ansi Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal AppName As String, _
    ByVal KeyName As String, _
    ByVal lpString As String, _
    ByVal FileName As String) As Integer

    ''' <summary>
    ''' Returns the key's text, or an empty string when it is absent. A 256-character buffer is
    ''' filled and then cut at the first null, so for a value of "120" InStr finds the null at 4 and
    ''' Mid keeps 3 characters. The return code is ignored.
    ''' </summary>
    Function CTGetProfileString(ByVal sConfigFileName As String, ByVal sSection As String, ByVal sKey As String) As String

        Dim sTmp As String
        Dim rc As Integer
        '
        ' First type byref. That's ok.
        '
        sTmp = Space(256)
        rc = GetPrivateProfileString(sSection, sKey, "", sTmp, 256, sConfigFileName)
        CTGetProfileString = Mid(sTmp, 1, InStr(sTmp, vbNullChar) - 1)

    End Function
    ''' <summary>
    ''' Win32 creates the section and key when they are missing. The Integer arguments at the call
    ''' sites become text by implicit conversion. The result code is discarded.
    ''' </summary>
    Sub CTSaveProfileString(ByVal sConfigFileName As String, ByVal sSection As String, ByVal sKey As String, ByVal sValue As String)

        Dim rc As Integer
        '
        ' Write the section, key, and value.
        '
        rc = WritePrivateProfileString(sSection, sKey, sValue, sConfigFileName)

    End Sub
    ''' <summary>
    ''' The levels go into the text boxes, and Shown converts them from there. Colorjudge and Time
    ''' are converted directly from text, so an empty or non-numeric entry throws
    ''' InvalidCastException.
    ''' </summary>
    Private Sub getparameter()
        sInputInifile = sPath & "\" & "Setting.ini"
        txtS.Text = CTGetProfileString(sInputInifile, "Condition", "Start")
        txtO.Text = CTGetProfileString(sInputInifile, "Condition", "OD")
        txtT.Text = CTGetProfileString(sInputInifile, "Condition", "Target")
        txtOL.Text = CTGetProfileString(sInputInifile, "Condition", "ODL")
        Colorjudge = CTGetProfileString(sInputInifile, "Condition", "Color")
        Time = CTGetProfileString(sInputInifile, "Condition", "Time")

    End Sub
    ''' <summary>
    ''' These Integer fields are filled by implicit string conversion, so missing keys in
    ''' Settinglo.ini make Load throw before the device exists.
    ''' </summary>
    Private Sub getlocation()
        sInputInifile = sPath & "\" & "Settinglo.ini"
        Xlo = CTGetProfileString(sInputInifile, "Condition", "X")
        Ylo = CTGetProfileString(sInputInifile, "Condition", "Y")
        Xsi = CTGetProfileString(sInputInifile, "Condition", "Xsize")
        Ysi = CTGetProfileString(sInputInifile, "Condition", "Ysize")
        judge = CTGetProfileString(sInputInifile, "Condition", "Judge")
    End Sub
    Private Sub savelocation(xlocation As Integer, ylocation As Integer, xsize As Integer, ysize As Integer)
        sInputInifile = sPath & "\" & "Settinglo.ini"
        CTSaveProfileString(sInputInifile, "Condition", "X", xlocation)
        CTSaveProfileString(sInputInifile, "Condition", "Y", ylocation)
        CTSaveProfileString(sInputInifile, "Condition", "Xsize", xsize)
        CTSaveProfileString(sInputInifile, "Condition", "Ysize", ysize)

    End Sub
    Private Sub savejudge(judge As Integer)
        sInputInifile = sPath & "\" & "Settinglo.ini"
        CTSaveProfileString(sInputInifile, "Condition", "Judge", judge)

    End Sub
    ''' <summary>
    ''' It stores the last write time of Setting.ini, in ticks, in writetime as a change marker.
    ''' </summary>
    Private Sub filetime()
        sInputInifile = sPath & "\" & "Setting.ini"
        writetime = System.IO.File.GetLastWriteTime(sInputInifile).Ticks
    End Sub
    ''' <summary>
    ''' The form must reach its saved size before initializedx runs, because the back buffer takes
    ''' its dimensions from Height and Width at that moment.
    ''' </summary>
    Private Sub directx_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        getlocation()
        Me.Height = Ysi
        Me.Width = Xsi
        Me.Location = New Point(Xlo, Ylo)
        Me.Size = New System.Drawing.Size(Xsi, Ysi)
        initializedx()
    End Sub
    Dim device As Device
    Dim buffer As VertexBuffer
    Dim testout As Boolean
    Dim judge As Integer
    Dim Colorjudge As Integer
    Dim writetime As Long
    Dim Xlo As Integer
    Dim Ylo As Integer
    Dim Xsi As Integer
    Dim Ysi As Integer
    ''' <summary>
    ''' The fields ending in 1, 2 and 3 are the red, green and blue arguments of Color.FromArgb.
    ''' Each must stay within 0 to 255, or the vertex builders throw ArgumentException.
    ''' </summary>
    Dim Start1 As Integer
    Dim Start2 As Integer
    Dim Start3 As Integer
    Dim OD1 As Integer
    Dim OD2 As Integer
    Dim OD3 As Integer
    Dim ODL1 As Integer
    Dim ODL2 As Integer
    Dim ODL3 As Integer
    Dim Target1 As Integer
    Dim Target2 As Integer
    Dim Target3 As Integer
    ''' <summary>
    ''' Milliseconds passed to Thread.Sleep between frames. Zero only yields the thread, and
    ''' negatives other than -1 throw.
    ''' </summary>
    Dim Time As Integer
    Public sPath               ' 程式執行路徑
    ''' <summary>
    ''' sPath is set before any ini access, so both ini files are resolved against the executable's
    ''' folder rather than the working directory.
    ''' </summary>
    Sub New()
        sPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)

        InitializeComponent()

    End Sub
    ''' <summary>
    ''' This handler never returns: DoEvents inside the loop is what keeps clicks and closing
    ''' working. Colorjudge 0 puts each level in all three channels (grey), and 1, 2 and 3 put it
    ''' only in red, green or blue. For example, Colorjudge 2 with Start 128 gives Color.FromArgb(0,
    ''' 128, 0). Any other value leaves the channels as the last pass set them, or zero on the first
    ''' pass.
    ''' </summary>
    Private Sub form1_Shown() Handles Me.Shown
reload:
        getparameter()
        filetime()
        ' The timestamp is captured after the read, so only a later write triggers the reload
        ' test.
        Dim loadedwritetime As Long
        loadedwritetime = writetime
        Dim StarS As Integer
        Dim ToD As Integer
        Dim ToT As Integer
        Dim ToL As Integer
        StarS = txtS.Text
        ToD = txtO.Text
        ToT = txtT.Text
        ToL = txtOL.Text
        If Colorjudge = 0 Then
            Start1 = StarS
            Start2 = StarS
            Start3 = StarS
            OD1 = ToD
            OD2 = ToD
            OD3 = ToD
            Target1 = ToT
            Target2 = ToT
            Target3 = ToT
            ODL1 = ToL
            ODL2 = ToL
            ODL3 = ToL
        ElseIf Colorjudge = 1 Then
            Start1 = StarS
            Start2 = 0
            Start3 = 0
            OD1 = ToD
            OD2 = 0
            OD3 = 0
            Target1 = ToT
            Target2 = 0
            Target3 = 0
            ODL1 = ToL
            ODL2 = 0
            ODL3 = 0
        ElseIf Colorjudge = 2 Then
            Start1 = 0
            Start2 = StarS
            Start3 = 0
            OD1 = 0
            OD2 = ToD
            OD3 = 0
            Target1 = 0
            Target2 = ToT
            Target3 = 0
            ODL1 = 0
            ODL2 = ToL
            ODL3 = 0
        ElseIf Colorjudge = 3 Then
            Start1 = 0
            Start2 = 0
            Start3 = StarS
            OD1 = 0
            OD2 = 0
            OD3 = ToD
            Target1 = 0
            Target2 = 0
            Target3 = ToT
            ODL1 = 0
            ODL2 = 0
            ODL3 = ToL
        End If
        ' Each pass shows Start for Time ms. OD is presented and then immediately replaced by
        ' Target, which stays for Time ms. ODL then remains on screen until the next pass draws
        ' Start.
        While True

            System.Windows.Forms.Application.DoEvents()
            filetime()
            If writetime <> loadedwritetime Then
                System.Threading.Thread.Sleep(100)
                getparameter()
                ' The handler starts again from its top, which re-reads the levels.
                GoTo reload
            End If
            creat_vertxbuffer()
            draw_me()
            System.Threading.Thread.Sleep(Time)
            creat_vertxbufferO()
            draw_me()
            creat_vertxbufferT()
            draw_me()
            System.Threading.Thread.Sleep(Time)
            creat_vertxbufferOL()
            draw_me()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End While
    End Sub
    ''' <summary>
    ''' The back buffer uses adapter 0's current display format and the form's size at call time.
    ''' The vertex buffer holds exactly the six transformed, colored vertices that each builder
    ''' writes.
    ''' </summary>
    Sub initializedx()

        Dim devpara As New PresentParameters

        devpara.BackBufferCount = 1
        devpara.BackBufferFormat = Manager.Adapters(0).CurrentDisplayMode.Format
        devpara.BackBufferHeight = Height
        devpara.BackBufferWidth = Width
        devpara.Windowed = True
        devpara.SwapEffect = SwapEffect.Discard

        device = New Device(0, DeviceType.Hardware, Handle, CreateFlags.SoftwareVertexProcessing, devpara)
        ' The two triangles written by the builders have opposite winding, (0,0)-(W,0)-(0,H)
        ' versus (W,H)-(W,0)-(0,H). With culling on, one half of the rectangle would disappear.
        device.RenderState.CullMode = Cull.None
        buffer = New VertexBuffer(GetType(CustomVertex.TransformedColored), 6, device, 0, CustomVertex.TransformedColored.Format, Pool.Managed)

    End Sub

    ''' <summary>
    ''' Six vertices form two triangles covering 0..Width by 0..Height in pre-transformed screen
    ''' coordinates (z 0, rhw 1). All six have the same color, so the fill is solid. SetData
    ''' replaces the whole buffer from offset 0.
    ''' </summary>
    Sub creat_vertxbuffer()
        Dim ar(5) As CustomVertex.TransformedColored
        ar(0) = New CustomVertex.TransformedColored(0, 0, 0, 1, Color.FromArgb(Start1, Start2, Start3).ToArgb)
        ar(1) = New CustomVertex.TransformedColored(Width, 0, 0, 1, Color.FromArgb(Start1, Start2, Start3).ToArgb)
        ar(2) = New CustomVertex.TransformedColored(0, Height, 0, 1, Color.FromArgb(Start1, Start2, Start3).ToArgb)
        ar(3) = New CustomVertex.TransformedColored(Width, Height, 0, 1, Color.FromArgb(Start1, Start2, Start3).ToArgb)
        ar(4) = New CustomVertex.TransformedColored(Width, 0, 0, 1, Color.FromArgb(Start1, Start2, Start3).ToArgb)
        ar(5) = New CustomVertex.TransformedColored(0, Height, 0, 1, Color.FromArgb(Start1, Start2, Start3).ToArgb)

        buffer.SetData(ar, 0, 0)
    End Sub
    ''' <summary>
    ''' This is the same rectangle as above, colored from the OD fields.
    ''' </summary>
    Sub creat_vertxbufferO()
        Dim ar(5) As CustomVertex.TransformedColored
        ar(0) = New CustomVertex.TransformedColored(0, 0, 0, 1, Color.FromArgb(OD1, OD2, OD3).ToArgb)
        ar(1) = New CustomVertex.TransformedColored(Width, 0, 0, 1, Color.FromArgb(OD1, OD2, OD3).ToArgb)
        ar(2) = New CustomVertex.TransformedColored(0, Height, 0, 1, Color.FromArgb(OD1, OD2, OD3).ToArgb)
        ar(3) = New CustomVertex.TransformedColored(Width, Height, 0, 1, Color.FromArgb(OD1, OD2, OD3).ToArgb)
        ar(4) = New CustomVertex.TransformedColored(Width, 0, 0, 1, Color.FromArgb(OD1, OD2, OD3).ToArgb)
        ar(5) = New CustomVertex.TransformedColored(0, Height, 0, 1, Color.FromArgb(OD1, OD2, OD3).ToArgb)
        buffer.SetData(ar, 0, 0)
    End Sub
    ''' <summary>
    ''' This is the same rectangle, colored from the Target fields.
    ''' </summary>
    Sub creat_vertxbufferT()
        Dim ar(5) As CustomVertex.TransformedColored
        ar(0) = New CustomVertex.TransformedColored(0, 0, 0, 1, Color.FromArgb(Target1, Target2, Target3).ToArgb)
        ar(1) = New CustomVertex.TransformedColored(Width, 0, 0, 1, Color.FromArgb(Target1, Target2, Target3).ToArgb)
        ar(2) = New CustomVertex.TransformedColored(0, Height, 0, 1, Color.FromArgb(Target1, Target2, Target3).ToArgb)
        ar(3) = New CustomVertex.TransformedColored(Width, Height, 0, 1, Color.FromArgb(Target1, Target2, Target3).ToArgb)
        ar(4) = New CustomVertex.TransformedColored(Width, 0, 0, 1, Color.FromArgb(Target1, Target2, Target3).ToArgb)
        ar(5) = New CustomVertex.TransformedColored(0, Height, 0, 1, Color.FromArgb(Target1, Target2, Target3).ToArgb)
        buffer.SetData(ar, 0, 0)
    End Sub
    ''' <summary>
    ''' This is the same rectangle, colored from the ODL fields.
    ''' </summary>
    Sub creat_vertxbufferOL()
        Dim ar(5) As CustomVertex.TransformedColored
        ar(0) = New CustomVertex.TransformedColored(0, 0, 0, 1, Color.FromArgb(ODL1, ODL2, ODL3).ToArgb)
        ar(1) = New CustomVertex.TransformedColored(Width, 0, 0, 1, Color.FromArgb(ODL1, ODL2, ODL3).ToArgb)
        ar(2) = New CustomVertex.TransformedColored(0, Height, 0, 1, Color.FromArgb(ODL1, ODL2, ODL3).ToArgb)
        ar(3) = New CustomVertex.TransformedColored(Width, Height, 0, 1, Color.FromArgb(ODL1, ODL2, ODL3).ToArgb)
        ar(4) = New CustomVertex.TransformedColored(Width, 0, 0, 1, Color.FromArgb(ODL1, ODL2, ODL3).ToArgb)
        ar(5) = New CustomVertex.TransformedColored(0, Height, 0, 1, Color.FromArgb(ODL1, ODL2, ODL3).ToArgb)
        buffer.SetData(ar, 0, 0)
    End Sub
    ''' <summary>
    ''' Draws whatever the most recent builder left in the shared buffer. The white clear is hidden
    ''' by the quad, and Present makes the frame visible at once.
    ''' </summary>
    Sub draw_me()

        device.Clear(ClearFlags.Target, Color.White, 0, 0)
        device.BeginScene()
        device.VertexFormat = CustomVertex.TransformedColored.Format
        device.SetStreamSource(0, buffer, 0)
        ' A triangle list needs three vertices per triangle, so two primitives consume all six
        ' vertices.
        device.DrawPrimitives(PrimitiveType.TriangleList, 0, 2)

        device.EndScene()
        device.Present()
    End Sub

    ''' <summary>
    ''' The current bounds are written before the relaunch, so the new process's Load reads them
    ''' back from Settinglo.ini.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        savelocation(Me.Location.X, Me.Location.Y, Me.Size.Width, Me.Size.Height)
        Restart()
    End Sub
    Private Sub Restart()
        ' The named executable is started from sPath, and then this process ends with its current
        ' exit code.
        Shell(sPath & "\" & "ODpattern-OD auto tool - final - V3.exe", AppWinStyle.NormalFocus)
        Environment.Exit(Environment.ExitCode)
    End Sub

    ''' <summary>
    ''' The process is ended directly because the Shown loop never returns control to the message
    ''' loop.
    ''' </summary>
    Private Sub form1_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Closed
        Environment.Exit(Environment.ExitCode)
        System.Windows.Forms.Application.Exit()

    End Sub
End Class

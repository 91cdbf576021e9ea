' Stand-in for Managed DirectX (Microsoft.DirectX.Direct3D), a renderer that needs Windows' Direct3D 9.
' It holds only what form1 calls: a Device draws into a back buffer with System.Drawing, filling
' transformed (window-pixel) triangles with their colour, and Present stretches the back buffer over
' the window's client area, as a windowed Direct3D device does.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Microsoft.DirectX.Direct3D
    Public Enum Format
        X8R8G8B8 = 22
    End Enum
    Public Enum SwapEffect
        Discard = 1
    End Enum
    Public Enum DeviceType
        Hardware = 1
    End Enum
    Public Enum CreateFlags
        SoftwareVertexProcessing = 32
    End Enum
    Public Enum Cull
        None = 1
    End Enum
    Public Enum ClearFlags
        Target = 1
    End Enum
    Public Enum PrimitiveType
        TriangleList = 4
    End Enum
    Public Enum Pool
        Managed = 1
    End Enum
    Public Enum Usage
        None = 0
    End Enum
    Public Enum LockFlags
        None = 0
    End Enum
    Public Enum VertexFormats
        Transformed = 4
        Diffuse = 64
    End Enum

    Public Class DisplayMode
        Public ReadOnly Property Format As Format = Format.X8R8G8B8
    End Class

    Public Class AdapterInformation
        Public ReadOnly Property CurrentDisplayMode As New DisplayMode
    End Class

    Public Class AdapterListCollection
        Default Public ReadOnly Property Item(index As Integer) As AdapterInformation
            Get
                Return New AdapterInformation
            End Get
        End Property
    End Class

    Public NotInheritable Class Manager
        Public Shared ReadOnly Property Adapters As New AdapterListCollection
    End Class

    Public Class PresentParameters
        Public BackBufferCount As Integer
        Public BackBufferFormat As Format
        Public BackBufferHeight As Integer
        Public BackBufferWidth As Integer
        Public Windowed As Boolean
        Public SwapEffect As SwapEffect
    End Class

    Public Class RenderStates
        Public CullMode As Cull
    End Class

    Public NotInheritable Class CustomVertex
        Public Structure TransformedColored
            Public Const Format As VertexFormats = VertexFormats.Transformed Or VertexFormats.Diffuse
            Public X, Y, Z, Rhw As Single
            Public Color As Integer
            Public Sub New(x As Single, y As Single, z As Single, rhw As Single, color As Integer)
                Me.X = x : Me.Y = y : Me.Z = z : Me.Rhw = rhw : Me.Color = color
            End Sub
        End Structure
    End Class

    Public Class VertexBuffer
        Friend Vertices As Array
        Public Sub New(vertexType As Type, numVerts As Integer, device As Device, usage As Usage, vertexFormat As VertexFormats, pool As Pool)
            Vertices = Array.CreateInstance(vertexType, numVerts)
        End Sub
        Public Sub SetData(data As Array, lockAtOffset As Integer, flags As LockFlags)
            Array.Copy(data, 0, Vertices, lockAtOffset, data.Length)
        End Sub
    End Class

    Public Class Device
        Public ReadOnly RenderState As New RenderStates
        Public VertexFormat As VertexFormats
        Private ReadOnly window As IntPtr
        Private ReadOnly back As Bitmap
        Private stream As VertexBuffer
        Public Sub New(adapter As Integer, deviceType As DeviceType, renderWindow As IntPtr, behaviorFlags As CreateFlags, presentationParameters As PresentParameters)
            window = renderWindow
            back = New Bitmap(presentationParameters.BackBufferWidth, presentationParameters.BackBufferHeight)
        End Sub
        ''' <summary>
        ''' Only the colour is used here: flags, depth and stencil are ignored, so this stub clears
        ''' the back buffer even when the flags leave out Target, whereas Direct3D clears only what
        ''' the flags name.
        ''' </summary>
        Public Sub Clear(flags As ClearFlags, color As Color, zdepth As Single, stencil As Integer)
            Using g = Graphics.FromImage(back)
                g.Clear(color)
            End Using
        End Sub
        Public Sub BeginScene()
        End Sub
        Public Sub EndScene()
        End Sub
        Public Sub SetStreamSource(streamNumber As Integer, streamData As VertexBuffer, offsetInBytes As Integer)
            stream = streamData
        End Sub
        ''' <summary>
        ''' This stub draws every primitive as a triangle list whatever primitiveType says, and
        ''' fills it flat in its first vertex's colour, whereas Direct3D by default shades between
        ''' the three vertex colours.
        ''' </summary>
        Public Sub DrawPrimitives(primitiveType As PrimitiveType, startVertex As Integer, primitiveCount As Integer)
            Using g = Graphics.FromImage(back)
                For t = 0 To primitiveCount - 1
                    Dim v(2) As CustomVertex.TransformedColored
                    Array.Copy(stream.Vertices, startVertex + 3 * t, v, 0, 3)
                    Using b As New SolidBrush(Color.FromArgb(v(0).Color))
                        g.FillPolygon(b, {New PointF(v(0).X, v(0).Y), New PointF(v(1).X, v(1).Y), New PointF(v(2).X, v(2).Y)})
                    End Using
                Next
            End Using
        End Sub
        Public Sub Present()
            Dim target = Control.FromHandle(window)
            Using g = target.CreateGraphics()
                g.DrawImage(back, target.ClientRectangle)
            End Using
            ' Mono's X11 driver sends queued drawing to the X server when it reads its events.
            Application.DoEvents()
        End Sub
    End Class
End Namespace

' Stand-in for Managed DirectX's Direct3D, which can't be had here: a renderer is not rebuilt.
' The device, sprites, lines and fonts keep what the client sets and draw nothing; a texture
' keeps its size, and Sprite.Draw takes a Nothing texture as the blank placeholder.
Imports System.Drawing

Namespace Microsoft.DirectX.Direct3D

    Public Enum Format
        Unknown = 0
        X8R8G8B8 = 22
        A8B8G8R8 = 32
    End Enum

    Public Enum SwapEffect
        Discard = 1
    End Enum

    Public Enum PresentInterval
        [Default] = 0
        Immediate = -2147483648
    End Enum

    Public Enum MultiSampleType
        None = 0
        TwoSamples = 2
        FourSamples = 4
        SixSamples = 6
    End Enum

    Public Enum DeviceType
        Hardware = 1
    End Enum

    <Flags>
    Public Enum CreateFlags
        SoftwareVertexProcessing = 32
    End Enum

    Public Enum Usage
        None = 0
        RenderTarget = 1
    End Enum

    Public Enum Pool
        [Default] = 0
        Managed = 1
    End Enum

    Public Enum Filter
        None = 1
    End Enum

    Public Enum BackBufferType
        Mono = 0
    End Enum

    <Flags>
    Public Enum ClearFlags
        Target = 1
    End Enum

    <Flags>
    Public Enum SpriteFlags
        None = 0
        AlphaBlend = 16
    End Enum

    Public Enum Blend
        Zero = 1
        One = 2
        SourceColor = 3
        SourceAlpha = 5
        InvSourceAlpha = 6
        BlendFactor = 14
        InvBlendFactor = 15
    End Enum

    Public Enum BlendOperation
        Add = 1
    End Enum

    Public Enum TextureArgument
        TextureColor = 2
    End Enum

    Public Structure DisplayMode
        Public Width As Integer
        Public Height As Integer
        Public Format As Format
    End Structure

    Public Class AdapterInformation
        Public ReadOnly Adapter As Integer
        ''' <summary>
        ''' Every adapter reports a fixed 800 by 600 X8R8G8B8 mode in this stub, unlike Direct3D,
        ''' which reports the display's actual current mode.
        ''' </summary>
        Public ReadOnly CurrentDisplayMode As New DisplayMode With {.Width = 800, .Height = 600, .Format = Format.X8R8G8B8}

        Public Sub New(ByVal Adapter As Integer)
            Me.Adapter = Adapter
        End Sub
    End Class

    Public Class AdapterListCollection
        Public ReadOnly [Default] As New AdapterInformation(0)

        Default Public ReadOnly Property Item(ByVal Index As Integer) As AdapterInformation
            Get
                ' Any index gives the same adapter 0 here, while Direct3D indexes the list of
                ' installed adapters.
                Return [Default]
            End Get
        End Property
    End Class

    Public NotInheritable Class Manager
        Public Shared ReadOnly Adapters As New AdapterListCollection
    End Class

    Public Class PresentParameters
        Public BackBufferFormat As Format
        Public BackBufferWidth As Integer
        Public BackBufferHeight As Integer
        Public SwapEffect As SwapEffect
        Public PresentationInterval As PresentInterval
        Public Windowed As Boolean
        Public MultiSample As MultiSampleType
        Public MultiSampleQuality As Integer
    End Class

    Public Class Transforms
        Public View As Matrix
    End Class

    Public Class RenderStates
        Public Lighting As Boolean
        Public MultiSampleAntiAlias As Boolean
        Public AlphaBlendEnable As Boolean
        Public SourceBlend As Blend
        Public DestinationBlend As Blend
        Public AlphaSourceBlend As Blend
        Public BlendOperation As BlendOperation
        Public BlendFactor As Color
    End Class

    Public Class TextureStage
        Public AlphaArgument0 As TextureArgument
    End Class

    Public Class TextureStates
        Private ReadOnly Stages(7) As TextureStage

        Default Public ReadOnly Property Item(ByVal Stage As Integer) As TextureStage
            Get
                If Stages(Stage) Is Nothing Then Stages(Stage) = New TextureStage
                Return Stages(Stage)
            End Get
        End Property
    End Class

    Public Class Surface
        Public ReadOnly Width As Integer
        Public ReadOnly Height As Integer

        Public Sub New(ByVal Width As Integer, ByVal Height As Integer)
            Me.Width = Width
            Me.Height = Height
        End Sub
    End Class

    Public Class Device
        Implements IDisposable

        Public ReadOnly PresentationParameters As PresentParameters
        Public ReadOnly Transform As New Transforms
        Public ReadOnly RenderState As New RenderStates
        Public ReadOnly TextureState As New TextureStates
        Public RenderTarget As Surface
        Private ReadOnly BackBuffer As Surface

        Public Sub New(ByVal Adapter As Integer, ByVal Type As DeviceType, ByVal RenderWindow As IntPtr, ByVal Flags As CreateFlags, ByVal Parameters() As PresentParameters)
            PresentationParameters = Parameters(0)
            BackBuffer = New Surface(PresentationParameters.BackBufferWidth, PresentationParameters.BackBufferHeight)
            RenderTarget = BackBuffer
        End Sub

        ''' <summary>
        ''' Clear, BeginScene, EndScene and Present do nothing in this stub, so no frame is ever
        ''' drawn or shown, unlike Direct3D.
        ''' </summary>
        Public Sub Clear(ByVal Flags As ClearFlags, ByVal Colour As Color, ByVal Z As Single, ByVal Stencil As Integer)
        End Sub

        Public Sub BeginScene()
        End Sub

        Public Sub EndScene()
        End Sub

        Public Sub Present()
        End Sub

        Public Sub SetRenderTarget(ByVal Index As Integer, ByVal Target As Surface)
            RenderTarget = Target
        End Sub

        Public Function GetBackBuffer(ByVal SwapChain As Integer, ByVal Index As Integer, ByVal Type As BackBufferType) As Surface
            Return BackBuffer
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Texture
        Implements IDisposable

        Public ReadOnly Width As Integer
        Public ReadOnly Height As Integer

        Public Sub New(ByVal Width As Integer, ByVal Height As Integer)
            Me.Width = Width
            Me.Height = Height
        End Sub

        ''' <summary>
        ''' Level is ignored, so every level has the full texture size, while in Direct3D each mip
        ''' level above 0 is half the size of the one before.
        ''' </summary>
        Public Function GetSurfaceLevel(ByVal Level As Integer) As Surface
            Return New Surface(Width, Height)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public NotInheritable Class TextureLoader
        ''' <summary>
        ''' A texture of the asked size; with 0, the size of the picture in the file.
        ''' </summary>
        Public Shared Function FromFile(ByVal Device As Device, ByVal SourceFile As String, ByVal Width As Integer, ByVal Height As Integer, ByVal MipLevels As Integer, ByVal Usage As Usage, ByVal Format As Format, ByVal Pool As Pool, ByVal Filter As Filter, ByVal MipFilter As Filter, ByVal ColorKey As Integer) As Texture
            Using Stream As New IO.FileStream(SourceFile, IO.FileMode.Open, IO.FileAccess.Read)
                Return FromStream(Device, Stream, Width, Height, MipLevels, Usage, Format, Pool, Filter, MipFilter, ColorKey)
            End Using
        End Function

        Public Shared Function FromStream(ByVal Device As Device, ByVal Stream As IO.Stream, ByVal Width As Integer, ByVal Height As Integer, ByVal MipLevels As Integer, ByVal Usage As Usage, ByVal Format As Format, ByVal Pool As Pool, ByVal Filter As Filter, ByVal MipFilter As Filter, ByVal ColorKey As Integer) As Texture
            ' Only a size is kept: format, pool, filters, mip levels and color key are ignored,
            ' and the picture is read only when a size is 0, while Direct3D always loads the
            ' picture into the texture.
            If Width = 0 Or Height = 0 Then
                Using Picture As New Bitmap(Stream)
                    Return New Texture(Picture.Width, Picture.Height)
                End Using
            End If
            Return New Texture(Width, Height)
        End Function
    End Class

    Public Class Sprite
        Implements IDisposable

        Public Sub New(ByVal Device As Device)
        End Sub

        Public Sub Begin(ByVal Flags As SpriteFlags)
        End Sub

        ''' <summary>
        ''' Draws nothing; a Nothing texture (a blank placeholder) is taken like any other.
        ''' </summary>
        Public Sub Draw(ByVal SourceTexture As Texture, ByVal SourceRectangle As Rectangle, ByVal Center As Vector3, ByVal Position As Vector3, ByVal Colour As Color)
        End Sub

        Public Sub [End]()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Line
        Implements IDisposable

        Public Width As Single

        Public Sub New(ByVal Device As Device)
        End Sub

        Public Sub Begin()
        End Sub

        Public Sub Draw(ByVal VertexList() As Vector2, ByVal Colour As Color)
        End Sub

        Public Sub [End]()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Font
        Implements IDisposable

        Public ReadOnly Description As System.Drawing.Font

        Public Sub New(ByVal Device As Device, ByVal Font As System.Drawing.Font)
            Description = Font
        End Sub

        ''' <summary>
        ''' Draws nothing; returns the text's height in lines of the font, as the real one returns
        ''' the height it drew.
        ''' </summary>
        Public Function DrawText(ByVal Sprite As Sprite, ByVal Text As String, ByVal X As Integer, ByVal Y As Integer, ByVal Colour As Color) As Integer
            If Text Is Nothing Then Return 0
            Return CInt(Description.GetHeight()) * (Text.Split(CChar(vbLf)).Length)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

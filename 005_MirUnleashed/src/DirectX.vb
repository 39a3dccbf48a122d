' Sets up Direct3D drawing for a form by filling presentation parameters from shared state,
' creating a hardware device on the form's handle, and then building the sprite, render-target
' texture and surface references that later drawing uses. All of these are assigned in Initialize.
Option Explicit On

Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX
Imports System.Windows.Forms
Imports Microsoft.VisualBasic


Module DirectX
    Public Sub Initialize(ByVal TargetForm As Form)

        DP.Width = 800
        DP.Height = 600
        ' The back buffer takes the current display format of the first adapter.
        DP.Format = Manager.Adapters(0).CurrentDisplayMode.Format


        ' Fill presentation parameters of our device
        D3Dpp = New PresentParameters
        D3Dpp.BackBufferFormat = DP.Format
        D3Dpp.BackBufferWidth = DP.Width
        D3Dpp.BackBufferHeight = DP.Height
        D3Dpp.SwapEffect = SwapEffect.Discard
        D3Dpp.PresentationInterval = PresentInterval.Immediate

        ' Modes 0–3 are full screen with 0, 2, 4 or 6 samples, and mode 4 is windowed. Any other
        ' value leaves Windowed and MultiSample at their defaults.
        If PresentMode = 0 Then
            D3Dpp.Windowed = False
            D3Dpp.MultiSample = MultiSampleType.None
        ElseIf PresentMode = 1 Then
            D3Dpp.Windowed = False
            D3Dpp.MultiSample = MultiSampleType.TwoSamples
            D3Dpp.MultiSampleQuality = 0
        ElseIf PresentMode = 2 Then
            D3Dpp.Windowed = False
            D3Dpp.MultiSample = MultiSampleType.FourSamples
            D3Dpp.MultiSampleQuality = 0
        ElseIf PresentMode = 3 Then
            D3Dpp.Windowed = False
            D3Dpp.MultiSample = MultiSampleType.SixSamples
            D3Dpp.MultiSampleQuality = 0
        ElseIf PresentMode = 4 Then
            D3Dpp.MultiSample = MultiSampleType.None
            D3Dpp.Windowed = True
        End If



        ' Create our Direct3D.Device object
        D3D = New Device(Manager.Adapters.Default.Adapter, _
                         DeviceType.Hardware, _
                         TargetForm.Handle, _
                         CreateFlags.SoftwareVertexProcessing, _
                         New PresentParameters() {D3Dpp})

        ' With bottom 500 and top -100, y=-100 is the top edge and y=200 is the vertical centre.
        D3D.Transform.View = Matrix.OrthoOffCenterLH(0, DP.Width, DP.Height - 100, -100, 1, 10)

        D3D.RenderState.Lighting = True
        GameSprite = New Sprite(D3D)
        ' The bitmap is loaded at 800x600 with one mip level as a render target in the default
        ' pool.
        AlphaTexture = TextureLoader.FromFile(D3D, My.Application.Info.DirectoryPath & "\Data\1.bmp", 800, 600, 1, Usage.RenderTarget, Format.A8B8G8R8, Pool.Default, Filter.None, Filter.None, 1)
        AlphaSurface = AlphaTexture.GetSurfaceLevel(0)

        GameSurface = D3D.GetBackBuffer(0, 0, BackBufferType.Mono)
    End Sub
End Module

' Paints a splash screen by drawing an embedded GIF as the background and overlaying the title,
' version, build number, an evaluation notice and a translated loading message at fixed pixel
' positions. The GIF is a colour or black-and-white variant, chosen from system info. All brushes,
' fonts, the bitmap and the resource stream are created on each paint and released before the base
' class paints.
Imports PocketPC.Intersoft.Tools.PocketPC
Imports PocketPC.Intersoft.Controls

Public Class frmSplash
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim FontFill As New SolidBrush(Color.White)
        Dim FontFillRed As New SolidBrush(Color.Bisque)
        Dim fntGrande As Font
        Dim bm As Bitmap
        Dim g As Graphics
        Dim pathname As String

        PocketPCElements.ShowStart(Me, False)

        ' The resource name is the root namespace plus the file name, so the GIF must be embedded
        ' under exactly that name.
        If CSystemInfo.IsMonocromo() = False Then
            pathname = (CMenuArea.g_NamespaceName & ".splash.gif")
        Else
            pathname = (CMenuArea.g_NamespaceName & ".splashbn.gif")
        End If

        ' We put an image from the namespace and assembly name compiled
        Dim ass As System.Reflection.Assembly

        ass = System.Reflection.Assembly.GetExecutingAssembly()

        ' GetManifestResourceStream returns Nothing for an unknown name, and the Bitmap
        ' constructor then throws, so a renamed resource breaks painting.
        Dim resStream As System.IO.Stream = ass.GetManifestResourceStream(pathname)
        bm = New Bitmap(resStream)

        fntGrande = New Font("Arial", 16, FontStyle.Bold)

        g = e.Graphics

        ' The image goes at the origin, so the text coordinates below are offsets into the image.
        g.DrawImage(bm, 0, 0)
        g.DrawString("Gestión", fntGrande, FontFill, 125, 32)
        g.DrawString("Comercial", fntGrande, FontFill, 115, 55)
        fntGrande.Dispose()
        fntGrande = Nothing

        fntGrande = New Font("Arial", 10, FontStyle.Bold)
        g.DrawString("Versión " & CSystemInfo.Version, fntGrande, FontFill, 130, 85)
        fntGrande.Dispose()
        fntGrande = Nothing

        fntGrande = New Font("Arial", 10, FontStyle.Bold)
        g.DrawString("Versión demostrativa", fntGrande, FontFillRed, 97, 130)
        g.DrawString("Solo para evaluación", fntGrande, FontFillRed, 100, 145)
        fntGrande.Dispose()
        fntGrande = Nothing

        fntGrande = New Font("Arial", 10, FontStyle.Bold)
        fntGrande.Dispose()
        fntGrande = Nothing

        fntGrande = New Font("Arial", 8, FontStyle.Regular)
        g.DrawString(CSystemInfo.CompilationNumber, fntGrande, FontFill, 135, 100)
        fntGrande.Dispose()
        fntGrande = Nothing

        fntGrande = New Font("Arial", 10, FontStyle.Bold)
        g.DrawString(Intersoft.Database.Tablas.Configuracion.CIdiomaData.TRANS("Cargando..."), fntGrande, FontFill, 110, 210)
        fntGrande.Dispose()
        fntGrande = Nothing

        bm.Dispose()
        resStream.Close()
        FontFill.Dispose()
        FontFillRed.Dispose()

        ' The base call comes last, so any Paint handlers draw over this content.
        MyBase.OnPaint(e)


    End Sub

End Class

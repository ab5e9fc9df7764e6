Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  Stark typisierte Ressourcenklasse für die Bilder von WelleRex (Basisname "WelleRex.Resources").
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("WelleRex.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property Angebot() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Angebot", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Anrede_einfügen() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Anrede_einfügen", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Auftragsordner() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Auftragsordner", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Email_Archiv() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Email_Archiv", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Email_erstellen() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Email_erstellen", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property In_DRARODOR_archivieren() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("In_DRARODOR_archivieren", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Kunden_Newsletter_senden() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Kunden_Newsletter_senden", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Kundenordner() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Kundenordner", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LogoCRMonPhone_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LogoCRMonPhone_16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Print() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Print", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ShakeHands_Normal_48x48() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ShakeHands_Normal_48x48", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Termine() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Termine", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Textbaustein() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Textbaustein", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Textbausteine_importieren() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Textbausteine_importieren", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Vorgang_bearbeiten() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Vorgang_bearbeiten", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property anrufen() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("anrufen", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property archiv_32() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("archiv_32", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property brief() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("brief", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property favorit() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("favorit", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fragezeichen_32() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fragezeichen_32", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property info_32() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("info_32", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property neue_email() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("neue_email", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pm_16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pm_16x16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property settings_32() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("settings_32", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property star_solid_c10_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("star_solid_c10_16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property star_solid_c11_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("star_solid_c11_16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property star_solid_c12_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("star_solid_c12_16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property star_solid_c13_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("star_solid_c13_16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property star_solid_c14_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("star_solid_c14_16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property star_solid_c1_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("star_solid_c1_16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property star_solid_c2_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("star_solid_c2_16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property star_solid_c3_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("star_solid_c3_16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property star_solid_c4_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("star_solid_c4_16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property star_solid_c5_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("star_solid_c5_16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property star_solid_c6_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("star_solid_c6_16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property star_solid_c7_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("star_solid_c7_16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property star_solid_c8_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("star_solid_c8_16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property star_solid_c9_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("star_solid_c9_16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property undo_blue_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("undo_blue_16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property undo_blue_32() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("undo_blue_32", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property undo_orange_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("undo_orange_16", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pm() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("pm", resourceCulture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property LogoCRMonPhone_48() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("LogoCRMonPhone_48", resourceCulture), Global.System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace

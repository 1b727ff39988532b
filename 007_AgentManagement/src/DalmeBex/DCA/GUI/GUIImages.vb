' Loads the images and the icon the GUI uses into one shared ImageSet the first time the class is
' touched, so callers read them through GUIImages.Images rather than calling ResourceLoader
' themselves. The shared constructor fills each field from a named resource file, then points four
' extra fields at images already loaded, so those pairs share the same objects. ImageSet is a
' structure, so code that copies Images or takes it as a parameter gets its own copy of the
' fields, though the Image objects themselves are shared references.
Imports AgentManagement
Imports System.Drawing

Namespace Global.DalmeBex.DCA.GUI
    Public Class GUIImages
        ''' <summary>
        ''' Filled only by the shared constructor; reading it from outside runs that constructor
        ''' first, so the fields are loaded before any caller sees them.
        ''' </summary>
        Public Shared Images As ImageSet
        ''' <summary>
        ''' A plain value type holding one reference per picture; ToolboxIcon is the only field
        ''' typed Icon, and all the others are Image.
        ''' </summary>
        Public Structure ImageSet
            Public AcceptImage As Image
            Public AddImage As Image
            Public CancelImage As Image
            Public CrossImage As Image
            Public CrossLargeImage As Image
            Public CogImage As Image
            Public DeleteImage As Image
            Public DiskImage As Image
            Public DoorOutImage As Image
            Public ExclamationImage As Image
            Public ExclamationLargeImage As Image
            Public FolderImage As Image
            Public FolderExploreImage As Image
            Public FolderGoImage As Image
            Public GetDataImage As Image
            Public HelpImage As Image
            Public HelpLargeImage As Image
            Public InstallImage As Image
            Public KeyImage As Image
            Public KeyLargeImage As Image
            Public KeyAddImage As Image
            Public KeyAddLargeImage As Image
            Public KeyDeleteImage As Image
            Public KeyDeleteLargeImage As Image
            Public KeyGoImage As Image
            Public KeyGoLargeImage As Image
            Public LoaderBarImage As Image
            Public LockAddImage As Image
            Public LockAddLargeImage As Image
            Public LockDeleteImage As Image
            Public LockDeleteLargeImage As Image
            Public LockEditImage As Image
            Public LockOpenImage As Image
            Public PageFindImage As Image
            Public RescanImage As Image
            Public ScanImage As Image
            Public TickImage As Image
            Public TickLargeImage As Image
            Public ToolboxIcon As Icon
            Public UninstallImage As Image
            Public UserImage As Image
            Public WrenchImage As Image
            Public WrenchOrangeImage As Image
            Public ZoomImage As Image
            ''' <summary>
            ''' These four fields have no resource file of their own; the shared constructor makes
            ''' them aliases of images that are already loaded.
            ''' </summary>
            Public AccentFont As Image
            Public WarningIcon As Image
            Public HeaderFont As Image
            Public QuestionIcon As Image
        End Structure


        ''' <summary>
        ''' Runs once per application domain, before the first access to any shared member. If a
        ''' ResourceLoader call throws here, the type initializer fails, and later accesses to
        ''' GUIImages raise TypeInitializationException.
        ''' </summary>
        Shared Sub New()
            ' Images is a shared field, so With writes each member straight into GUIImages.Images
            ' rather than into a temporary copy of the structure.
            With GUIImages.Images
                .AcceptImage = ResourceLoader.getImage("accept.png")
                .AddImage = ResourceLoader.getImage("add.png")
                .CancelImage = ResourceLoader.getImage("cancel.png")
                .CrossImage = ResourceLoader.getImage("cross.png")
                .CrossLargeImage = ResourceLoader.getImage("cross_large.png")
                .DeleteImage = ResourceLoader.getImage("delete.png")
                .DiskImage = ResourceLoader.getImage("disk.png")
                .DoorOutImage = ResourceLoader.getImage("door_out.png")
                .ExclamationImage = ResourceLoader.getImage("exclamation.png")
                .ExclamationLargeImage = ResourceLoader.getImage("exclamation_large.png")
                .FolderImage = ResourceLoader.getImage("folder.png")
                .FolderExploreImage = ResourceLoader.getImage("folder_explore.png")
                .FolderGoImage = ResourceLoader.getImage("folder_go.png")
                .GetDataImage = ResourceLoader.getImage("getdata.png")
                .CogImage = ResourceLoader.getImage("cog.png")
                .HelpImage = ResourceLoader.getImage("help.png")
                .HelpLargeImage = ResourceLoader.getImage("help_large.png")
                .InstallImage = ResourceLoader.getImage("install.png")
                .KeyImage = ResourceLoader.getImage("key.png")
                .KeyLargeImage = ResourceLoader.getImage("key_large.png")
                .KeyAddImage = ResourceLoader.getImage("key_add.png")
                .KeyAddLargeImage = ResourceLoader.getImage("key_add_large.png")
                .KeyDeleteImage = ResourceLoader.getImage("key_delete.png")
                .KeyDeleteLargeImage = ResourceLoader.getImage("key_delete_large.png")
                .KeyGoImage = ResourceLoader.getImage("key_go.png")
                .KeyGoLargeImage = ResourceLoader.getImage("key_go_large.png")
                ' This is the only GIF; all the other Image entries load PNG files.
                .LoaderBarImage = ResourceLoader.getImage("loaderbar.gif")
                .LockAddImage = ResourceLoader.getImage("lock_add.png")
                .LockAddLargeImage = ResourceLoader.getImage("lock_add_large.png")
                .LockDeleteImage = ResourceLoader.getImage("lock_delete.png")
                .LockDeleteLargeImage = ResourceLoader.getImage("lock_delete_large.png")
                .LockEditImage = ResourceLoader.getImage("lock_edit.png")
                .LockOpenImage = ResourceLoader.getImage("lock_open.png")
                .PageFindImage = ResourceLoader.getImage("page_find.png")
                .RescanImage = ResourceLoader.getImage("rescan.png")
                .ScanImage = ResourceLoader.getImage("scan.png")
                .TickImage = ResourceLoader.getImage("tick.png")
                .TickLargeImage = ResourceLoader.getImage("tick_large.png")
                ' The field is typed Icon, so it is loaded through getIcon rather than getImage.
                .ToolboxIcon = ResourceLoader.getIcon("toolbox.ico")
                .UninstallImage = ResourceLoader.getImage("uninstall.png")
                .UserImage = ResourceLoader.getImage("user.png")
                .WrenchImage = ResourceLoader.getImage("wrench.png")
                .WrenchOrangeImage = ResourceLoader.getImage("wrench_orange.png")
                .ZoomImage = ResourceLoader.getImage("zoom.png")
                ' These aliases must come after the fields they copy are assigned; placed earlier,
                ' they would receive Nothing. Afterwards AccentFont and ExclamationImage refer to
                ' the same Image object, so disposing one disposes both.
                .AccentFont = .ExclamationImage
                .WarningIcon = .ExclamationLargeImage
                .HeaderFont = .HelpImage
                .QuestionIcon = .HelpLargeImage
            End With
        End Sub
    End Class
End Namespace

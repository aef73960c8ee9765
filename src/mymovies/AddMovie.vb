' Declares one part of the partial Windows Forms class AddMovie, which also holds the program's
' entry point. Main installs the default HTTP encoder and then runs a new AddMovie form on the
' message loop. The constructor turns on visual styles before InitializeComponent builds the
' controls, and Dispose releases the designer's component container before the base form. The rest
' declares the form's controls and dialogs as WithEvents fields, plus private fields that keep
' state shared by the form's other methods.
Imports Microsoft.Win32
Imports System.Xml
Imports System.Web

Namespace mymovies
Partial Public Class AddMovie
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Windows Forms and its common dialogs, such as OpenFileDialog and FolderBrowserDialog, need
    ''' the UI thread to run in a single-threaded apartment, which this attribute sets for the entry
    ''' thread.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        ' Mono's HttpUtility reads its encoder from the .config, whose appSettings holds the
        ' restrictions element it doesn't know: the default encoder is set here instead.
        System.Web.Util.HttpEncoder.Current = System.Web.Util.HttpEncoder.Default
        ' Application.Run blocks until this form closes. The encoder assignment comes before it so
        ' that all encoding done while the form is open uses the default encoder.
        System.Windows.Forms.Application.Run(New AddMovie)
    End Sub

    Public Sub New()
        MyBase.New()
        ' Visual styles only affect controls created after this call, which is why it comes before
        ' InitializeComponent.
        System.Windows.Forms.Application.EnableVisualStyles()
        System.Windows.Forms.Application.DoEvents()
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit Dispose, when disposing is True, not during
        ' finalization. The Nothing check covers a form whose designer never created the
        ' container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base form is disposed last so that it still exists while the components it hosts are
        ' released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring the controls WithEvents lets methods in other parts of this partial class attach
    ''' to their events through Handles clauses. If a new object is assigned to one of these fields,
    ''' those handlers move to the new object.
    ''' </summary>
    Friend WithEvents OpenCoverFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SelectVideoFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents lstResults As System.Windows.Forms.ListBox
    Friend WithEvents btnAddTitle As System.Windows.Forms.Button
    Friend WithEvents btnSelectCover As System.Windows.Forms.Button
    Friend WithEvents picCover As System.Windows.Forms.PictureBox
    Friend WithEvents rbtOnline As System.Windows.Forms.RadioButton
    Friend WithEvents rbtOffline As System.Windows.Forms.RadioButton
    Friend WithEvents txtLocalTitle As System.Windows.Forms.TextBox
    Friend WithEvents txtOriginalTitle As System.Windows.Forms.TextBox
    Friend WithEvents txtProductionYear As System.Windows.Forms.TextBox
    Friend WithEvents txtDVDRelease As System.Windows.Forms.TextBox
    Friend WithEvents txtGenre As System.Windows.Forms.TextBox
    Friend WithEvents txtRating As System.Windows.Forms.TextBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents txtUrl As System.Windows.Forms.TextBox
    Friend WithEvents lblUrl As System.Windows.Forms.Label
    Friend WithEvents lblMPAARating As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents txtRuntime As System.Windows.Forms.TextBox
    Friend WithEvents lblRuntime As System.Windows.Forms.Label
    Friend WithEvents txtDirector As System.Windows.Forms.TextBox
    Friend WithEvents txtActor As System.Windows.Forms.TextBox
    Friend WithEvents btnAddEditActor As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents cmbLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents picActor As System.Windows.Forms.PictureBox
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents lblEdit As System.Windows.Forms.Label
    Friend WithEvents cmbMovies As System.Windows.Forms.ComboBox
    Friend WithEvents btnCancelEdit As System.Windows.Forms.Button
    Friend WithEvents btnDeleteTitle As System.Windows.Forms.Button
    Friend WithEvents txtTagLine As System.Windows.Forms.TextBox
    Friend WithEvents lblTagLine As System.Windows.Forms.Label
    Friend WithEvents chkWatched As System.Windows.Forms.CheckBox
    Friend WithEvents lstActors As System.Windows.Forms.ListBox
    Friend WithEvents btnImportCover As System.Windows.Forms.Button
    Friend WithEvents txtTrailerUrl As System.Windows.Forms.TextBox
    Friend WithEvents cmbMPAARating As System.Windows.Forms.ComboBox
    Friend WithEvents txtMPAARatingCause As System.Windows.Forms.TextBox
    Friend WithEvents lblMPAARatingCause As System.Windows.Forms.Label
    Friend WithEvents lblSearch As System.Windows.Forms.Label
    Friend WithEvents lblLocalTitle As System.Windows.Forms.Label
    Friend WithEvents lblOriginalTitle As System.Windows.Forms.Label
    Friend WithEvents lblProductionYear As System.Windows.Forms.Label
    Friend WithEvents lblDVDRelease As System.Windows.Forms.Label
    Friend WithEvents lblTrailerUrl As System.Windows.Forms.Label
    Friend WithEvents lblGenre As System.Windows.Forms.Label
    Friend WithEvents lblRating As System.Windows.Forms.Label
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents lblDirector As System.Windows.Forms.Label
    Friend WithEvents SelectImportFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SelectImportFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblActors As System.Windows.Forms.Label
#End Region

    '=================================================================
    'global vars
    Private strDirectorUrl As String = ""
    Private strDirectorBiography As String = ""
    Private strFocusTableHtml As String = ""
    Private bolFirstLoad As Boolean = True
    ''' <summary>
    ''' This field starts as Nothing, so any code that reads it before a document is assigned has to
    ''' allow for Nothing.
    ''' </summary>
    Private xmlLocalization As XmlDocument = Nothing
    ''' <summary>
    ''' These lists are created together with the form, so they are never Nothing. They hold untyped
    ''' Object items, so values read back need a conversion.
    ''' </summary>
    Private aryMovieIds As New ArrayList
    Private aryActorUrls As New ArrayList
    Private aryActorCharacters As New ArrayList
    Private aryActorBiographys As New ArrayList
    Private aryEditMovieIds As New ArrayList
    ''' <summary>
    ''' The counter starts at 0 for each new form instance.
    ''' </summary>
    Private intOfflineDiscNumber As Integer = 0
End Class
End Namespace

' Designer-style partial form class that builds its window in the constructor and releases its
' components on disposal. It declares the menu items as WithEvents fields so event handlers can
' bind to them through Handles clauses. It also holds a few private integers and a collection as
' per-form state. Dispose first frees the designer component container only when called
' explicitly, and then always hands off to the base form.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The container is released only on an explicit Dispose (disposing True) and only if
            ' one was created, so a finalizer call or a form without components skips this step.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' This runs in Finally, so the base form's own cleanup still happens even if disposing
            ' the container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses attach to these menu items, and assigning a new object to a
    ''' field moves those handlers from the old item to the new one.
    ''' </summary>
    Friend WithEvents ProofreaderF8ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The numbered ToolStripMenuItem fields are separators that only divide menu groups and raise
    ''' no handled events.
    ''' </summary>
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DiskimageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AttachDiskimageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DetachDiskimageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LoadFromDiskToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveToDiskToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DirectoryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LoadPETSCIIFromDiskToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SavePETSCIIToDiskToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChangeFontToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChangeASCIITokenizerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ChangeBasicDialectTokensToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CreateEmptyDiskimageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportBinaryAsDATAToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ProjectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewProjectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenProjectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveProjectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripSeparator

    ''' <summary>
    ''' These integers start at zero and BackJump starts as Nothing, so code that reads them must
    ''' tolerate those initial values. BackJump is a Visual Basic Collection, whose items are
    ''' indexed from 1.
    ''' </summary>
    Private Cnt As Integer
    Private MinY As Integer
    Private BackJump As Collection
    Private ContextX As Integer
    Private ContextY As Integer


End Class

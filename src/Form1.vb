' Declares a Windows Forms window holding query, date-range, aggregation and option controls, plus
' a shared default-instance accessor. Main runs the message loop on the My.Forms instance.
' DefInstance keeps its own cached form, built through CreateInstance, which is separate from the
' one Main shows unless it is assigned through the setter.
Option Strict Off
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class Form1
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Cached form returned by DefInstance; it is rebuilt whenever it is Nothing or disposed.
    ''' </summary>
    Private Shared m_vb6FormDefInstance As Form1
    ''' <summary>
    ''' True only while the DefInstance getter is inside CreateInstance.
    ''' </summary>
    Private Shared m_InitializingDefInstance As Boolean
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTipMain As System.Windows.Forms.ToolTip
    Public WithEvents cmdQuery As System.Windows.Forms.Button
    Public WithEvents cmdOptionsOK As System.Windows.Forms.Button
    Public WithEvents chkSmoothing As System.Windows.Forms.CheckBox
    Public WithEvents txtBeginYear As System.Windows.Forms.TextBox
    Public WithEvents txtBeginPeriod As System.Windows.Forms.TextBox
    Public WithEvents txtEndYear As System.Windows.Forms.TextBox
    Public WithEvents txtEndPeriod As System.Windows.Forms.TextBox
    Public WithEvents txtBeginDay As System.Windows.Forms.TextBox
    Public WithEvents txtEndDay As System.Windows.Forms.TextBox
    Public WithEvents Option1 As System.Windows.Forms.RadioButton
    Public WithEvents Option2 As System.Windows.Forms.RadioButton
    Public WithEvents chkEccentric As System.Windows.Forms.CheckBox
    Public WithEvents cmdAggOK As System.Windows.Forms.Button
    Public WithEvents optDaily As System.Windows.Forms.RadioButton
    Public WithEvents optMonthly As System.Windows.Forms.RadioButton
    Public WithEvents optQuarterly As System.Windows.Forms.RadioButton
    Public WithEvents optAnnual As System.Windows.Forms.RadioButton
    Public WithEvents optMultiYear As System.Windows.Forms.RadioButton
    Public CommonDialog1Open As System.Windows.Forms.OpenFileDialog
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents lblBeginPeriod As System.Windows.Forms.Label
    Public WithEvents lblEndPeriod As System.Windows.Forms.Label
    Public WithEvents lblBeginDay As System.Windows.Forms.Label
    Public WithEvents lblEndDay As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents lblCount As System.Windows.Forms.Label
    Public WithEvents lblStatus As System.Windows.Forms.Label
    Private isInitializingComponent As Boolean

    ''' <summary>
    ''' Windows Forms and dialogs such as OpenFileDialog need a single-threaded apartment.
    ''' </summary>
    <System.STAThread()> _
    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(My.Forms.Form1)
    End Sub

    Public Shared Property DefInstance() As Form1
        Get
            ' The disposed check means that reading DefInstance after the form has been closed
            ' yields a fresh form rather than a dead one.
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = CreateInstance()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As Form1)
            ' Any value is stored, including Nothing, which makes the next read create a new form.
            m_vb6FormDefInstance = Value
        End Set
    End Property

    Public Shared Function CreateInstance() As Form1
        Dim theForm As New Form1()
        ' Form_Load is called directly here, so its work runs at construction, before the form is
        ' shown.
        theForm.Form_Load()
        CreateInstance = theForm
    End Function
End Class

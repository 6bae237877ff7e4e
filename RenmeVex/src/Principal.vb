' Holds the state of the application's main Windows Forms window: the controls the designer
' creates, a tray icon with its context menu, lock objects, queues, counters and flags shared by
' the rest of the class. The constructor builds the controls, and Dispose releases the designer
' container and then the tray icon before the base form is disposed. The two user32 imports and
' the two message constants are the usual Win32 set for dragging a window with the mouse.
Imports System.Threading
Imports System.Runtime.InteropServices

Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Drawing.Graphics

Imports System.Drawing.Imaging
Imports System.Drawing.Printing

Imports System.Security.Cryptography


Imports System.Data.SqlClient
Imports System.IO
Imports System.Environment

Imports System.Runtime.InteropServices.Marshal


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Principal
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are declared WithEvents, assigning a different control to one of them
    ''' moves any Handles-clause handlers over to the new instance.
    ''' </summary>
    Friend WithEvents butCambiarImpresion As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtPasswordProxy As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtUsuarioProxy As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtUrlProxy As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents cmbBPP As System.Windows.Forms.ComboBox
    Friend WithEvents chkIniciarMinimizado As System.Windows.Forms.CheckBox
    Friend WithEvents txtURLWacom As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents FSWGetstrokes As System.IO.FileSystemWatcher
    Friend WithEvents TabCertificado As System.Windows.Forms.TabPage
    Friend WithEvents WebBrowserCert As System.Windows.Forms.WebBrowser
    Friend WithEvents txtPasswordCert As System.Windows.Forms.TextBox
    Friend WithEvents txtUsuarioCert As System.Windows.Forms.TextBox
    Friend WithEvents btnAccederCert As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents btnCerrarCert As System.Windows.Forms.Button
    Friend WithEvents lblProgresoCert As System.Windows.Forms.Label
    Friend WithEvents TimerWEB As System.Windows.Forms.Timer
    Friend WithEvents TimerWEBCert As System.Windows.Forms.Timer
    Friend WithEvents chkCertificado As System.Windows.Forms.CheckBox
    Friend WithEvents chkMultiinstancia As System.Windows.Forms.CheckBox
    Friend WithEvents TabFirmaWacom As System.Windows.Forms.TabPage
    Friend WithEvents WebBrowserFirmaWacom As System.Windows.Forms.WebBrowser
    Friend WithEvents TimerWEBFirmaWacom As System.Windows.Forms.Timer
    Friend WithEvents btnCerrarFirmaWacom As System.Windows.Forms.Button
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents btnAccederFirmaWacom As System.Windows.Forms.Button
    Friend WithEvents txtPasswordFirmaWacom As System.Windows.Forms.TextBox
    Friend WithEvents txtUsuarioFirmaWacom As System.Windows.Forms.TextBox
    Friend WithEvents lblProgresoFirmaWacom As System.Windows.Forms.Label
    Friend WithEvents chkFirmaWacom As System.Windows.Forms.CheckBox
    Friend WithEvents RadioAdobe As System.Windows.Forms.RadioButton
    Friend WithEvents txtRutaAdobe As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents butCambiarAdobe As System.Windows.Forms.Button
    Friend WithEvents chkap701c As System.Windows.Forms.CheckBox
    Friend WithEvents chkVisorTrazos As System.Windows.Forms.CheckBox


    ''' <summary>
    ''' Parameters are declared as Integer, so wParam and lParam can carry only 32-bit values
    ''' through this import.
    ''' </summary>
    <DllImportAttribute("user32.dll")> _
     Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function


    <DllImportAttribute("user32.dll")> _
     Private Shared Function ReleaseCapture() As Integer
    End Function

    ''' <summary>
    ''' Sending WM_NCLBUTTONDOWN with HTCAPTION right after ReleaseCapture makes Windows treat the
    ''' mouse press as a press on the title bar, so the window follows the mouse as if dragged by
    ''' its caption.
    ''' </summary>
    Private Const HTCAPTION As Integer = &H2
    Private Const WM_NCLBUTTONDOWN As Integer = &HA1

    ''' <summary>
    ''' This icon is created at field initialization and never added to components, so
    ''' components.Dispose does not reach it and Dispose has to release it separately.
    ''' </summary>
    Private WithEvents oNotifyIcon As New NotifyIcon
    Private oContextMenu As New ContextMenu
    ''' <summary>
    ''' Each lock is its own private ReadOnly object, the usual SyncLock target. Because the fields
    ''' are ReadOnly, the reference cannot be swapped, so the same instance is always locked.
    ''' </summary>
    Private ReadOnly Bloqueo As New Object
    Private ReadOnly BloqueoSplitter As New Object
    Private ReadOnly BloqueoPDF As New Object
    Private ReadOnly BloqueoCertificado As New Object
    Private ReadOnly BloqueoFirmaWacom As New Object

    Dim bColor As Boolean = False
    Dim oArray As New ArrayList
    Dim cierre As Boolean = False 'Si el usuario elige cerrar, mediante el menu contextual del icono, pondremos a true esta variable para que esto sea asi.

    Dim dt As New DataTable
    Dim stadoimpresion As Boolean = False
    Dim cargandoConfiguracion As Boolean = True


    ''' <summary>
    ''' All three counters start at zero.
    ''' </summary>
    Dim contadorWEB As Integer = 0
    Dim contadorWEBCert As Integer = 0
    Dim contadorWEBFirmaWacom As Integer = 0
    Dim PathAplicacion As String = ""
    Dim iteracion_foto As String = String.Empty
    Dim elementoAfectado As String = String.Empty

    Dim auxWacomURL As String
    Dim BindingSource1 As New BindingSource()
    ''' <summary>
    ''' These are non-generic Queue objects that store items as Object, so callers must cast
    ''' whatever they dequeue.
    ''' </summary>
    Dim miCola As New Queue()
    Dim miColaPDF As New Queue()
    Dim esperandoImprimir As Boolean = False

    Dim cadenaCert As String = String.Empty
    Dim buclePDF As Boolean = False

    Dim shiftActivo As Boolean
    Dim procesoGetStrokes As Process
    Dim bloqueoInstancia As FileStream
    ''' <summary>
    ''' Although the name looks like a constant, this is a mutable field, so its starting value of
    ''' 360 can be changed at run time.
    ''' </summary>
    Dim TIMEOUTWEB As Integer = 360


    ''' <summary>
    ''' InitializeComponent builds the designer controls, so it must run before any WithEvents
    ''' control field is used.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Descartar reemplazos de formularios para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form still disposes even if disposing a component
        ' throws.
        Try
            ' disposing is False when this runs from the finalizer. Other managed objects may
            ' already be finalized at that point, so they are disposed only when it is True.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            ' The tray icon is disposed here, while the display is still open; left to its finalizer,
            ' it would throw at exit.
            If disposing Then oNotifyIcon.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class

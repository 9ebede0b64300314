' Declares part of a Windows Forms window: its grid columns and payroll button, the state it keeps
' for the current user, installation, date filter and web service client, and its construction and
' disposal. Dispose releases the components container only during explicit disposal, then always
' hands off to the base form.
Imports EnvioUnico.WebServiceEnvioUnico

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Trabajadores
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each column is declared WithEvents, so handlers elsewhere in the class can bind to it with
    ''' Handles clauses.
    ''' </summary>
    Friend WithEvents DataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn8 As DataGridViewTextBoxColumn
    Friend WithEvents CENTRO As DataGridViewTextBoxColumn
    Friend WithEvents HORAS_EXTRA As DataGridViewTextBoxColumn
    Friend WithEvents IMP_EXTRA As DataGridViewTextBoxColumn
    Friend WithEvents COEFICIENTE As DataGridViewTextBoxColumn
    Friend WithEvents CONCEPTOLIBRA As DataGridViewTextBoxColumn
    Friend WithEvents CODIGO As DataGridViewTextBoxColumn
    Friend WithEvents NOMBRE As DataGridViewTextBoxColumn
    Friend WithEvents AADD As DataGridViewTextBoxColumn
    Friend WithEvents PADEL As DataGridViewTextBoxColumn
    Friend WithEvents CURSOS As DataGridViewTextBoxColumn
    Friend WithEvents PT As DataGridViewTextBoxColumn
    Friend WithEvents FORMADOR As DataGridViewTextBoxColumn
    Friend WithEvents REGULARIZACION As DataGridViewTextBoxColumn
    Friend WithEvents COMERCIAL As DataGridViewTextBoxColumn
    Friend WithEvents cmd_Nominas As Button

#Region "Variables de modulo"
    Dim CodUsuario As Integer
    Dim CodInstalacion As Integer
    Dim FiltroFecha As String
    Dim EmailLaboral As String
    Dim Meses As String()
    Dim Anho As String()
    ''' <summary>
    ''' Created once per form instance as a field initializer, before the constructor body runs, and
    ''' shared by every method of the form.
    ''' </summary>
    Dim WebService As New WebService1SoapClient
    Dim Laboral As Boolean
    ''' <summary>
    ''' Starts empty rather than Nothing, so items can be added without a null check.
    ''' </summary>
    Dim ListaInstalaciones As New List(Of Integer)
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes base Form disposal run even if releasing the components throws.
        Try
            ' When disposing is False the call comes from finalization, so managed components are
            ' left alone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class

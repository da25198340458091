Imports System.Collections.Concurrent
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.ApplicationServices

''' <summary>
''' The monitor as its tests reach it: by reflection (its assembly is copied beside the tests,
''' not referenced, since it shares type names with the service), its frmMain built as the program builds it.
''' </summary>
Friend Module MonitorTools

    Friend ReadOnly Moniteur As Assembly = Assembly.Load("Volume_Elnovia_Server_Monitor")

    ''' <summary>
    ''' Stands in for the OS starting Volume_Elnovia_Server_Monitor.exe. Under the test host there is
    ''' no entry assembly, and Mono's ApplicationBase.Info caches, in its private field m_AssemblyInfo,
    ''' an AssemblyInfo of whatever assembly asks first; frmMain's name check (claWinMain) needs the
    ''' monitor's own, else it shows a box and ends the process. My.Application is one per thread.
    ''' </summary>
    Private Sub Demarrer_Comme_Exe()
        Dim l_App = Moniteur.GetType("Volume_Elnovia_Server.My.MyProject").GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        GetType(ApplicationBase).GetField("m_AssemblyInfo", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(l_App, New AssemblyInfo(Moniteur))
    End Sub

    ''' <summary>
    ''' frmMain as My.MyApplication makes and shows it. The handler its constructor adds to
    ''' Application.ThreadException (claWinMain.OnApplicationError, which may End) is taken off again:
    ''' the test process must never reach it.
    ''' </summary>
    Friend Function Ouvrir_Moniteur() As Form
        Demarrer_Comme_Exe()
        Dim l_Frm As Form = Activator.CreateInstance(Moniteur.GetType("Volume_Elnovia_Server.frmMain"))
        RemoveHandler Application.ThreadException, CType([Delegate].CreateDelegate(GetType(ThreadExceptionEventHandler), Membre(l_Frm, "_oWinMain"), "OnApplicationError"), ThreadExceptionEventHandler)
        l_Frm.Show()
        Application.DoEvents()
        Return l_Frm
    End Function

    ''' <summary>Closes the monitor and the windows it opened; _Arret_Immediat lets the close through.</summary>
    Friend Sub Fermer_Moniteur(p_Frm As Form)
        For Each l_Form As Form In New ArrayList(Application.OpenForms)
            If l_Form IsNot p_Frm AndAlso l_Form.GetType().Assembly Is Moniteur Then l_Form.Dispose()
        Next
        Ecrire_Membre(p_Frm, "_Arret_Immediat", True)
        p_Frm.Dispose()
    End Sub

    ''' <summary>A field or property (public or not) of a form or control: controls, menu items, flags.</summary>
    Friend Function Membre(p_Objet As Object, p_Nom As String) As Object
        Const l_Flags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance
        Dim l_Prop = p_Objet.GetType().GetProperty(p_Nom, l_Flags)
        If l_Prop IsNot Nothing Then Return l_Prop.GetValue(p_Objet)
        Return p_Objet.GetType().GetField(p_Nom, l_Flags).GetValue(p_Objet)
    End Function

    Friend Sub Ecrire_Membre(p_Objet As Object, p_Nom As String, p_Valeur As Object)
        p_Objet.GetType().GetField(p_Nom, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(p_Objet, p_Valeur)
    End Sub

    ''' <summary>Calls a private method of the form; its own exception comes out as it is.</summary>
    Friend Function Appeler(p_Objet As Object, p_Nom As String, ParamArray p_Args() As Object) As Object
        Try
            Return p_Objet.GetType().GetMethod(p_Nom, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(p_Objet, p_Args)
        Catch ex As TargetInvocationException
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            Throw
        End Try
    End Function

    ''' <summary>Raises a control's event as the user's action does (OnKeyDown, OnColumnClick...).</summary>
    Friend Sub Declencher(p_Controle As Control, p_Methode As String, p_Args As EventArgs)
        Appeler(p_Controle, p_Methode, p_Args)
        Application.DoEvents()
    End Sub

    ''' <summary>The lines of the monitor's list with their icon index, top to bottom.</summary>
    Friend Function Lignes(p_Frm As Form) As List(Of String)
        Dim l_Lignes As New List(Of String)
        For Each l_Item As ListViewItem In CType(Membre(p_Frm, "lvw_Messages"), ListView).Items
            l_Lignes.Add(l_Item.ImageIndex & "|" & l_Item.Text)
        Next
        Return l_Lignes
    End Function

    ''' <summary>Processes the window's events until p_Condition holds (at most 5 s).</summary>
    Friend Function Attendre(p_Condition As Func(Of Boolean)) As Boolean
        For i = 1 To 100
            Application.DoEvents()
            If p_Condition() Then Return True
            Thread.Sleep(50)
        Next
        Return False
    End Function

End Module

''' <summary>
''' While a test runs, closes every message box (and a thread exception dialog, should one come)
''' from a timer thread (BeginInvoke on the box), keeping the text of each, so no test waits on one.
''' </summary>
Friend NotInheritable Class FermeurBoites
    Implements IDisposable

    Private ReadOnly _Timer As Threading.Timer
    Public ReadOnly Textes As New ConcurrentQueue(Of String)

    Public Sub New()
        _Timer = New Threading.Timer(AddressOf f_Fermer, Nothing, 100, 100)
    End Sub

    Private Sub f_Fermer(p_Etat As Object)
        Dim l_Formes As ArrayList
        Try
            l_Formes = New ArrayList(Application.OpenForms)
        Catch ex As InvalidOperationException
            Exit Sub
        End Try
        For Each l_Form As Form In l_Formes
            Dim l_Type = l_Form.GetType().FullName
            If (l_Type.Contains("MessageBox") OrElse l_Type.Contains("ThreadExceptionDialog")) AndAlso l_Form.IsHandleCreated Then
                Dim l_Boite = l_Form
                l_Boite.BeginInvoke(New Action(
                    Sub()
                        If Not l_Boite.Visible Then Exit Sub
                        Dim l_Champ = l_Boite.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        Textes.Enqueue(If(l_Champ Is Nothing, l_Type, CStr(l_Champ.GetValue(l_Boite))))
                        l_Boite.Close()
                    End Sub))
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Timer.Dispose()
    End Sub
End Class

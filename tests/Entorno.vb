Imports System.Net
Imports System.Reflection
Imports GE_STR_Cls

' Lo que comparten las pruebas: la carpeta de instalación con su Cfg.xml (se deja como estaba),
' el servidor de prueba STR_Srv y las ayudas para llegar a los controles y a los MsgBox.
<CollectionDefinition("STR")>
Public Class STR_Col
    Implements ICollectionFixture(Of Entorno)
End Class

Public Class Entorno
    Implements IDisposable

    Public Shared ReadOnly FldrInst As String = Path.Combine(FileIO.SpecialDirectories.ProgramFiles, "Dalrenix Informatica\STR_Svc")
    Public Shared ReadOnly ArchCfg As String = Path.Combine(FldrInst, "Cfg.xml")
    Public Shared SrvFldr As String = Tmp()
    Public Shared Lsn As HttpListener
    Private ReadOnly _CfgAnt() As Byte

    Sub New()
        Directory.CreateDirectory(FldrInst)
        If File.Exists(ArchCfg) Then _CfgAnt = File.ReadAllBytes(ArchCfg)
        Lsn = STR_Srv.Srv_Ini(SrvFldr)
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        Lsn.Close()
        If _CfgAnt Is Nothing Then File.Delete(ArchCfg) Else File.WriteAllBytes(ArchCfg, _CfgAnt)
        Directory.Delete(Path.Combine(Path.GetTempPath(), "STR_Pruebas"), True)
    End Sub

    Public Shared Function Tmp() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "STR_Pruebas", Guid.NewGuid().ToString("N"))).FullName
    End Function

    Public Shared Sub Cfg_Grd(ByVal ID As String, ByVal Bas As String, Optional ByVal Min As Integer = 5)
        Dim Cfg As New GERc_Cfg With {.IDFte = ID, .URLSvr = "http://127.0.0.1:8085/", .FldrBas = Bas, .MinTmrItv = Min, .Nom = "Fuente " & ID}
        Cfg.Sz(ArchCfg)
    End Sub

    Public Shared Function Esperar(ByVal Cond As Func(Of Boolean), Optional ByVal Seg As Integer = 30) As Boolean
        Dim Fin As Date = Now.AddSeconds(Seg)
        While Not Cond()
            If Now > Fin Then Return False
            Threading.Thread.Sleep(200)
        End While
        Return True
    End Function

    Public Shared Function Leer(ByVal Arch As String) As String
        Return If(File.Exists(Arch), File.ReadAllText(Arch), "")
    End Function

    'Las entradas del registro de eventos guardado en la carpeta Log
    Public Shared Function Log_Txt(ByVal Log As String) As String
        Return String.Join(vbLf, Directory.GetFiles(Log, "*.log", SearchOption.AllDirectories).Select(AddressOf Leer))
    End Function

    Private Const _BF As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    'Un control Friend WithEvents de un formulario
    Public Shared Function Mbr(ByVal Obj As Object, ByVal Nom As String) As Object
        Return Obj.GetType().GetProperty(Nom, _BF).GetValue(Obj)
    End Function

    'Un método no público, como lo llama su evento
    Public Shared Sub Llamar(ByVal Obj As Object, ByVal Nom As String, ParamArray Args() As Object)
        Obj.GetType().GetMethod(Nom, _BF).Invoke(Obj, Args)
    End Sub

    'Contesta Res, en orden, a los próximos MsgBox de este hilo; la función dice si los hubo
    Public Shared Function Responder(ParamArray Res() As DialogResult) As Func(Of Boolean)
        Dim Hubo As Integer = 0, Ult As Form = Nothing
        Dim Tmr As New Timer With {.Interval = 100}
        AddHandler Tmr.Tick, Sub()
                                 For Each Frm As Form In Application.OpenForms
                                     If Frm.Modal AndAlso Frm IsNot Ult Then
                                         Ult = Frm
                                         Frm.DialogResult = Res(Hubo)
                                         Hubo += 1
                                         If Hubo = Res.Length Then Tmr.Stop()
                                         Exit For
                                     End If
                                 Next
                             End Sub
        Tmr.Start()
        Return Function() Hubo = Res.Length
    End Function
End Class

Imports System.IO
Imports System.Xml.Serialization

' Registros compartidos por el servicio (Imports GE_STR_Cls.Xml) y el panel (Imports GE_STR_Cls)
Public Module Xml

    ''' <summary>
    ''' Registro de configuración de la fuente; se guarda como XML en Cfg.xml.
    ''' </summary>
    Public Class GERc_Cfg
        Public IDFte As String 'ID de la fuente
        Public URLSvr As String 'URL del servidor del STR
        Public FldrBas As String 'Carpeta base
        Public MinTmrItv As Integer 'Intervalo de notificación
        Public Nom As String 'Nombre de la fuente

        'Graba el registro en el archivo
        Public Sub Sz(ByVal NomArch As String)
            Using Arch As New StreamWriter(NomArch)
                Dim Ser As New XmlSerializer(GetType(GERc_Cfg))
                Ser.Serialize(Arch, Me)
            End Using
        End Sub

        'Lee un registro grabado en el archivo
        Public Function Dsz(ByVal NomArch As String) As GERc_Cfg
            Using Arch As New StreamReader(NomArch)
                Dim Ser As New XmlSerializer(GetType(GERc_Cfg))
                Return CType(Ser.Deserialize(Arch), GERc_Cfg)
            End Using
        End Function
    End Class

End Module

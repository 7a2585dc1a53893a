' Stand-in for the Jayrock JSON writer (Jayrock.Json.JsonWriter / JsonTextWriter), with only the members
' the program calls; the writing is handed on to Newtonsoft.Json's JsonTextWriter.
Imports System.IO

Namespace Global.Jayrock.Json

    ''' <summary>
    ''' Jayrock's JsonWriter is abstract; this stub is concrete and passes each call to the wrapped
    ''' Newtonsoft writer.
    ''' </summary>
    Public Class JsonWriter
        Private ReadOnly m_Writer As Newtonsoft.Json.JsonWriter

        Protected Sub New(ByVal writer As Newtonsoft.Json.JsonWriter)
            m_Writer = writer
        End Sub

        Public Sub WriteStartArray()
            m_Writer.WriteStartArray()
        End Sub

        Public Sub WriteEndArray()
            m_Writer.WriteEndArray()
        End Sub

        Public Sub WriteStartObject()
            m_Writer.WriteStartObject()
        End Sub

        Public Sub WriteEndObject()
            m_Writer.WriteEndObject()
        End Sub

        Public Sub WriteMember(ByVal name As String)
            m_Writer.WritePropertyName(name)
        End Sub

        Public Sub WriteValue(ByVal value As String)
            m_Writer.WriteValue(value)
        End Sub
    End Class

    Public Class JsonTextWriter
        Inherits JsonWriter

        Public Sub New(ByVal output As TextWriter)
            MyBase.New(New Newtonsoft.Json.JsonTextWriter(output))
        End Sub
    End Class

End Namespace

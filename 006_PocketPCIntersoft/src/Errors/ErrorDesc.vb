' Records an exception with extra name/value details and appends a text report of it to a log
' file. IErrorDesc holds the exception and the details collection. CErrorDesc fills them in
' Publish, adding a timestamp and the executing assembly's full name, and then, when an exception
' is present, calls Dump. Dump formats the details and the exception's public properties and
' appends them through WriteToLog. NotAssert turns a failed condition into an ArgumentException
' and publishes it, while ToString and MsgBoxError show only the exception message.
Imports System.Reflection
Imports System.IO

Imports PocketPC.Intersoft.Database

Namespace Errors
#Region "Class to manage Exceptions"
Public MustInherit Class IErrorDesc
    ''' <summary>
    ''' Initial capacity of every details collection created here; it is converted to Integer where
    ''' used.
    ''' </summary>
    Protected m_AdditionalInfoInitialCapacity As Long = 10
    Protected m_InnerException As Exception
    Protected m_AdditionalInfo As System.Collections.Specialized.NameValueCollection

    Public MustOverride Sub ResetError()
    Public MustOverride Sub Publish(ByVal InnerException As Exception, Optional ByVal AdditionalInfo As System.Collections.Specialized.NameValueCollection = Nothing)
    Public MustOverride Function IsError() As Boolean
    Public MustOverride Function MsgBoxError() As Boolean
    Public MustOverride Function NotAssert(ByVal TestCondition As Boolean, ByVal TestedString As String, ByVal AdditionalInfo As String) As Boolean

    Public ReadOnly Property InnerException() As Exception
        Get
            Return m_InnerException
        End Get
    End Property

    ''' <summary>
    ''' The base constructor calls the overridable ResetError, so a derived class's override runs
    ''' before that class's own field initializers.
    ''' </summary>
    Public Sub New()
        Call ResetError()
    End Sub

    ''' <summary>
    ''' A plain string or other object lands in this overload, while a NameValueCollection argument
    ''' picks the more specific one. The value is wrapped in a new collection under the "FuncDesc"
    ''' key and passed on to the collection overload.
    ''' </summary>
    Public Overridable Sub Publish(ByVal InnerException As Exception, _
                                   ByVal AdditionalInfo As Object)
        Me.m_InnerException = InnerException
        m_AdditionalInfo = New Collections.Specialized.NameValueCollection(CType(m_AdditionalInfoInitialCapacity, Integer))
        m_AdditionalInfo.Add("FuncDesc", AdditionalInfo)
        Me.Publish(InnerException, m_AdditionalInfo)
    End Sub

End Class

Public Class CErrorDesc
    Inherits IErrorDesc

    ''' <summary>
    ''' DeleteErrorFile reads this path from a fresh instance, so changing the default here moves
    ''' both the log and the file it deletes.
    ''' </summary>
    Protected m_DestPathFile As String = "\My Documents\error.txt"
    Private m_NewLine As String = vbCrLf
    Const m_TEXT_SEPARATOR As String = "*********************************************"

    Public Overrides Sub ResetError()
        Me.m_InnerException = Nothing
        Me.m_AdditionalInfo = Nothing
    End Sub

    ''' <summary>
    ''' The passed collection is kept by reference, so the caller's own collection gains the
    ''' TimeStamp and FullName entries. NameValueCollection.Add on an existing key joins values with
    ''' commas, so publishing one collection twice puts both timestamps in one entry. A Nothing
    ''' exception records the details but writes nothing.
    ''' </summary>
    Public Overrides Overloads Sub Publish(ByVal InnerException As Exception, _
                                           Optional ByVal AdditionalInfo As System.Collections.Specialized.NameValueCollection = Nothing)
        Me.m_InnerException = InnerException
        Me.m_AdditionalInfo = AdditionalInfo
        If m_AdditionalInfo Is Nothing Then
            m_AdditionalInfo = New Collections.Specialized.NameValueCollection(CType(m_AdditionalInfoInitialCapacity, Integer))
        End If
        m_AdditionalInfo.Add("TimeStamp", DateTime.Now.ToString)
        m_AdditionalInfo.Add("FullName", Reflection.Assembly.GetExecutingAssembly.FullName)
        If Me.IsError Then
            Call Dump()
        End If
    End Sub

    Public Overrides Function IsError() As Boolean
        IsError = m_InnerException IsNot Nothing
    End Function

    Public Overrides Function MsgBoxError() As Boolean
        If Not IsError() Then
            Return False
        End If

        ' Shows ToString, so the box carries only the exception message, not the full report.
        MsgBox(Me.ToString(), MsgBoxStyle.Critical)
        Return True
    End Function

    ''' <summary>
    ''' Returns True when TestCondition is False, meaning the assertion failed, after publishing an
    ''' ArgumentException whose message embeds both strings. Entries are added to whatever details
    ''' collection is already held, so details from earlier calls stay in it until ResetError.
    ''' </summary>
    Public Overrides Function NotAssert(ByVal TestCondition As Boolean, ByVal TestedString As String, ByVal AdditionalInfo As String) As Boolean
        If Not TestCondition Then
            If m_AdditionalInfo Is Nothing Then
                m_AdditionalInfo = New Collections.Specialized.NameValueCollection(CInt(m_AdditionalInfoInitialCapacity))
            End If

            m_AdditionalInfo.Add("Tested String", TestedString)
            m_AdditionalInfo.Add("FuncDesc", AdditionalInfo)

            Dim e As New ArgumentException("CerrorDesc::NotAssert(" & TestedString & ", " & AdditionalInfo & ")")
            Publish(e, m_AdditionalInfo)

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Scans the exception's properties for the one named Message and writes only that; with no
    ''' exception it returns a fixed notice framed by blank lines.
    ''' </summary>
    Public Overrides Function ToString() As String

        Dim propertiesList As PropertyInfo()
        Dim ex As Exception
        Dim i As Integer
        Dim prop As PropertyInfo
        Dim s As String

        Dim sb As New System.Text.StringBuilder

        i = 1

        If m_InnerException Is Nothing Then
            s = String.Format("{0}{0}No Exception object has been provided..{0}", m_NewLine)
            sb.Append(s)
            Return sb.ToString()
        End If

        ex = m_InnerException

        propertiesList = ex.GetType.GetProperties()

        'Exception Properties
        For Each prop In propertiesList
            If prop.Name = "Message" Then
                s = String.Format("{0}{1}: {2}", m_NewLine, prop.Name, prop.GetValue(ex, Nothing))
                sb.Append(s)
            End If
        Next

        Return sb.ToString()
    End Function

    'Used to Append to text file
    Private Function Dump() As Boolean

        Dim propertiesList As PropertyInfo()
        Dim ex As Exception
        Dim exceptions As Collections.Specialized.NameValueCollection
        Dim s As String
        Dim i As Integer
        Dim prop As PropertyInfo
        Dim text As String

        Dim sb As New System.Text.StringBuilder

        i = 1

        ' VerifyValidSource always returns True, so the report is always built.
        If Not VerifyValidSource() Then
            Return IsError()
        End If

        '*** Escribimos el TimeStamp
        text = String.Format("{0}EXCEPTION REPORT: {1}", m_NewLine, Date.Now.ToString("dd-MMM-yyyy HH:mm:ss"))
        sb.Append(text)

        '*** Escribimos toda la información añadida
        If m_AdditionalInfo IsNot Nothing Then

            text = String.Format("{0}General Information {0}{1}{0}Additional Info:", m_NewLine, m_TEXT_SEPARATOR)
            sb.Append(text)

            ' For Each over a NameValueCollection yields its keys, and Get joins repeated values
            ' of a key with commas.
            For Each s In m_AdditionalInfo
                text = String.Format("{0}{1}: {2}", m_NewLine, s, m_AdditionalInfo.Get(s))
                sb.Append(text)
            Next
        End If

        ' Publish calls Dump only when an exception is set, so this branch is not reached from
        ' there; if it were, the text would be returned without being written.
        If m_InnerException Is Nothing Then
            s = String.Format("{0}{0}No Exception object has been provided..{0}", m_NewLine)
            sb.Append(s)
            Return IsError()
        End If


        ex = m_InnerException
        ' i stays 1, so the section header always reads "1) Exception Information".
        text = String.Format("{0}{0}{1}) Exception Information{0}{2}", _
                              m_NewLine, i.ToString(), m_TEXT_SEPARATOR)
        sb.Append(text)
        text = String.Format("{0}Exception Type: {1}", _
                              m_NewLine, ex.GetType().FullName)
        sb.Append(text)

        'Exception Properties
        propertiesList = ex.GetType.GetProperties
        For Each prop In propertiesList

            'We don't print Inner Exception and stacktrace
            If Not (prop.Name = "InnerException") And Not (prop.Name = "StackTrace") Then
                If prop.GetValue(ex, Nothing) Is Nothing Then
                    text = String.Format("{0}{1}: NULL", m_NewLine, prop.Name)
                    sb.Append(text)
                Else
                    'we treat IErrorDesc AdditionalInfo directly
                    If prop.Name = "AdditionalInformation" Then
                        If prop.GetValue(ex, Nothing) IsNot Nothing Then
                            ' A property named AdditionalInformation is cast to
                            ' NameValueCollection and listed entry by entry by index, key and
                            ' value.
                            exceptions = CType(prop.GetValue(ex, Nothing), Collections.Specialized.NameValueCollection)
                            If exceptions.Count > 0 Then
                                text = String.Format("{0}AdditionalInformation:", m_NewLine)
                                sb.Append(text)
                                For j As Integer = 0 To exceptions.Count - 1
                                    text = String.Format("{0}{1}: {2}", m_NewLine, exceptions.GetKey(j), exceptions.Item(j))
                                    sb.Append(text)
                                Next
                            End If
                        End If
                        'we have the rest of exceptions
                    Else
                        text = String.Format("{0}{1}: {2}", m_NewLine, prop.Name, prop.GetValue(ex, Nothing))
                        sb.Append(text)
                    End If
                End If
            End If
        Next

        WriteToLog(sb.ToString())

        Return IsError()

    End Function
    Private Sub WriteToLog(ByVal Text As String)
        ' Append mode creates the file if it is absent, and the Using block closes it after each
        ' report.
        Using sw2 As StreamWriter = New StreamWriter(m_DestPathFile, True)
            sw2.WriteLine(Text)
        End Using
    End Sub

    Private Function VerifyValidSource() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returns True only when an existing log file was deleted; otherwise the function ends without
    ''' Return and yields False.
    ''' </summary>
    Public Shared Function DeleteErrorFile() As Boolean
        Dim ed As New CErrorDesc

        If File.Exists(ed.m_DestPathFile) Then
            File.Delete(ed.m_DestPathFile)
            Return True
        End If
    End Function
End Class
#End Region
End Namespace

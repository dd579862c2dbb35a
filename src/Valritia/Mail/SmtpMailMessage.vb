Namespace Valritia.Mail
    ''' <summary>
    ''' SmtpMailMessage の概要の説明です
    ''' </summary>
    Public Class SmtpMailMessage
        ''' <summary>
        ''' Sender used for the outgoing message; manage_proxy_smtp sets it for each queued message.
        ''' </summary>
        Private _from_address As String
        ''' <summary>
        ''' ClassServer reads and writes only from_address, to_list and data_list; it never sets
        ''' to_address, Subject or Body.
        ''' </summary>
        Private _to_address As String
        Private _subject As String
        Private _body As String

        ''' <summary>
        ''' Both lists start empty, so add_to and add_data work without assigning a list first.
        ''' </summary>
        Private _to_list As New List(Of String)
        Private _data_list As New List(Of String)
        Public Sub New()
        End Sub
        Public Property from_address() As String
            Set(Value As String)
                _from_address = Value
            End Set
            Get
                Return Me._from_address
            End Get
        End Property
        Public Property to_address() As String
            Set(Value As String)
                _to_address = Value
            End Set
            Get
                Return Me._to_address
            End Get
        End Property
        Public Property Subject() As String
            Set(Value As String)
                _subject = Value
            End Set
            Get
                Return Me._subject
            End Get
        End Property
        Public Property Body() As String
            Set(Value As String)
                _body = Value
            End Set
            Get
                Return Me._body
            End Get
        End Property

        Public Sub add_to(email As String)
            _to_list.Add(email)
        End Sub
        Public Sub clear_to()
            _to_list.Clear()
        End Sub
        ''' <summary>
        ''' The setter stores the caller's list itself. After ClassServer assigns a queued list,
        ''' add_to and clear_to change that queued list.
        ''' </summary>
        Public Property to_list() As List(Of String)
            Set(Value As List(Of String))
                _to_list = Value
            End Set
            Get
                Return Me._to_list
            End Get
        End Property
        Public Sub add_data(line As String)
            _data_list.Add(line)
        End Sub
        Public Sub clear_data()
            _data_list.Clear()
        End Sub
        ''' <summary>
        ''' Holds raw message lines in order. The setter stores the given list itself, so add_data
        ''' and clear_data then act on the caller's list.
        ''' </summary>
        Public Property data_list() As List(Of String)
            Set(Value As List(Of String))
                _data_list = Value
            End Set
            Get
                Return Me._data_list
            End Get
        End Property
    End Class
End Namespace

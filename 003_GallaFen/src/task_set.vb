' Builds a task set request, sends it, and parses the reply into a response object. Constructing a
' request loads the shared account and fills the module, action and credential fields. Callers
' then set the task fields and call prf_request. Several text setters store the value only after
' passing it through ToBase64, while the remaining fields are stored as given. prf_request turns
' any failure into a response with return 0 and the exception text instead of throwing.
Imports System.Xml.Serialization
Public Class task_set
    ''' <summary>
    ''' Shared by every request instance in the process. Each constructor reloads it through
    ''' puss_load_user, so all requests see the account as it was last loaded.
    ''' </summary>
    Protected Friend Shared _account As Account = New Account()

    <Serializable()>
    Public Class request
        ''' <summary>
        ''' Order matters: the account must be loaded before user and pwd are copied from it. They
        ''' are taken at construction, so later changes to the account do not reach this request.
        ''' </summary>
        Public Sub New()
            puss_load_user(_account)
            [module] = "task"
            action = "set"
            user = _account.account
            pwd = _account.key
        End Sub

        Private _module As String
        Public Property [module]() As String
            Get
                Return _module
            End Get
            Set(value As String)
                _module = value
            End Set
        End Property
        Private _action As String
        Public Property action() As String
            Get
                Return _action
            End Get
            Set(value As String)
                _action = value
            End Set
        End Property
        Private _user As String
        Public Property user() As String
            Get
                Return _user
            End Get
            Set(value As String)
                _user = value
            End Set
        End Property
        Private _pwd As String
        Public Property pwd() As String
            Get
                Return _pwd
            End Get
            Set(value As String)
                _pwd = value
            End Set
        End Property
        Private _taskid As String
        Public Property taskid() As String
            Get
                Return _taskid
            End Get
            Set(value As String)
                _taskid = value
            End Set
        End Property
        Private _deviceid As String
        Public Property deviceid() As String
            Get
                Return _deviceid
            End Get
            Set(value As String)
                _deviceid = value
            End Set
        End Property
        Private _name As String
        Public Property name() As String
            Get
                Return _name
            End Get
            Set(value As String)
                ' The stored value is the result of ToBase64, so the getter does not return what
                ' was assigned. Copying a value from one request to another through these
                ' properties therefore applies ToBase64 twice. The same holds for uniqueid,
                ' address1, address2, street, city and description.
                _name = ToBase64(value)
            End Set
        End Property
        Private _lat As String
        Public Property lat() As String
            Get
                Return _lat
            End Get
            Set(value As String)
                _lat = value
            End Set
        End Property
        Private _lon As String
        Public Property lon() As String
            Get
                Return _lon
            End Get
            Set(value As String)
                _lon = value
            End Set
        End Property
        Private _points As String
        Public Property points() As String
            Get
                Return _points
            End Get
            Set(value As String)
                _points = value
            End Set
        End Property
        Private _uniqueid As String
        Public Property uniqueid() As String
            Get
                Return _uniqueid
            End Get
            Set(value As String)
                _uniqueid = ToBase64(value)
            End Set
        End Property
        Private _address1 As String
        Public Property address1() As String
            Get
                Return _address1
            End Get
            Set(value As String)
                _address1 = ToBase64(value)
            End Set
        End Property
        Private _address2 As String
        Public Property address2() As String
            Get
                Return _address2
            End Get
            Set(value As String)
                _address2 = ToBase64(value)
            End Set
        End Property
        Private _street As String
        Public Property street() As String
            Get
                Return _street
            End Get
            Set(value As String)
                _street = ToBase64(value)
            End Set
        End Property
        Private _housenumber As String
        Public Property housenumber() As String
            Get
                Return _housenumber
            End Get
            Set(value As String)
                ' Unlike street, housenumber is stored as given, as are code, country, category,
                ' phone, mobile and email.
                _housenumber = value
            End Set
        End Property
        Private _code As String
        Public Property code() As String
            Get
                Return _code
            End Get
            Set(value As String)
                _code = value
            End Set
        End Property
        Private _city As String
        Public Property city() As String
            Get
                Return _city
            End Get
            Set(value As String)
                _city = ToBase64(value)
            End Set
        End Property
        Private _country As String
        Public Property country() As String
            Get
                Return _country
            End Get
            Set(value As String)
                _country = value
            End Set
        End Property
        Private _category As String
        Public Property category() As String
            Get
                Return _category
            End Get
            Set(value As String)
                _category = value
            End Set
        End Property
        Private _phone As String
        Public Property phone() As String
            Get
                Return _phone
            End Get
            Set(value As String)
                _phone = value
            End Set
        End Property
        Private _mobile As String
        Public Property mobile() As String
            Get
                Return _mobile
            End Get
            Set(value As String)
                _mobile = value
            End Set
        End Property
        Private _email As String
        Public Property email() As String
            Get
                Return _email
            End Get
            Set(value As String)
                _email = value
            End Set
        End Property
        Private _description As String
        Public Property description() As String
            Get
                Return _description
            End Get
            Set(value As String)
                _description = ToBase64(value)
            End Set
        End Property

        Protected Friend Function prf_request() As response
            Dim res As String

            Dim r As New response()
            Try
                ' Sends this request object to the account's url_www and passes the raw reply
                ' through prsf_apiUnzip before parsing.
                res = pusf_send(_account.url_www, Me)
                res = prsf_apiUnzip(res)
                ' The reply is a list of key:=value pairs separated by ';'. For
                ' "return:=1;id:=42;reason:=ok", the loop sets return to 1, id to "42" and reason
                ' to "ok". Unknown keys and empty pieces, such as one after a trailing ';', are
                ' skipped.
                Dim Data() As String = res.Split(";"c)
                For i As Integer = 0 To Data.Count - 1

                    ' Split cuts at every ":=", so only the text before a second one is kept:
                    ' "reason:=a:=b" gives reason "a". A return, reason or id piece with no ":="
                    ' has no entry(1), and reading it throws into the Catch.
                    Dim entry() As String = Split(Data(i), ":=")
                    If entry(0) = "return" Then
                        ' CInt throws on non-numeric text, which also ends in the Catch with
                        ' return 0.
                        r.return = CInt(entry(1))
                    ElseIf entry(0) = "reason" Then
                        r.reason = entry(1)
                    ElseIf entry(0) = "id" Then
                        r.id = entry(1)
                    End If
                Next

                ' Keys missing from the reply keep their defaults: return is 0, and id and reason
                ' are Nothing. A reply without return therefore reads like one where an exception
                ' occurred.
                Return r
            Catch ex As Exception
                ' Any exception, whether from sending, unzipping or parsing, yields return 0 with
                ' the exception message as reason. An id parsed before the failure stays set.
                With r
                    .return = 0
                    .reason = ex.Message
                End With
                Return r
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Result of prf_request; return is nonzero only when the reply carried a nonzero return value.
    ''' </summary>
    Public Class response
        Private _return As Integer
        Public Property [return]() As Integer
            Get
                Return _return
            End Get
            Set(value As Integer)
                _return = value
            End Set
        End Property
        Private _id As String
        Public Property id() As String
            Get
                Return _id
            End Get
            Set(value As String)
                _id = value
            End Set
        End Property
        Private _reason As String
        Public Property reason() As String
            Get
                Return _reason
            End Get
            Set(value As String)
                _reason = value
            End Set
        End Property
    End Class
End Class

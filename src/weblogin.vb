Imports System.Security.Cryptography
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Net

''' <summary>
''' Holds a logged-in user's session data and is Serializable so BinaryFormatter can write its
''' private fields. Each property reads and writes its field directly, with no checks.
''' </summary>
<Serializable()> _
Public Class ClsWebUser
    Private mUserName As String
    Private mUserIPEP As Net.IPEndPoint
    ''' <summary>
    ''' This is the only field with a default; the others start at Nothing, 0 or False.
    ''' </summary>
    Private mUserTime As Integer = 60 '分钟
    Private mDirectorPartID As Integer
    Private mUserID As Long
    Private mPassword As String '密码密文加密
    Private mPublicKeyXml As String
    Private mWebGuid As String
    Private mClientGuid As String
    Private mDirectorPart As String
    Private mSystem As Boolean '系统管理员
    Property System() As Boolean
        Get
            Return mSystem
        End Get
        Set(ByVal Value As Boolean)
            mSystem = Value
        End Set
    End Property
    Property DirectorPart() As String
        Get
            Return mDirectorPart
        End Get
        Set(ByVal Value As String)
            mDirectorPart = Value
        End Set
    End Property
    Property ClientGuid() As String
        Get
            Return mClientGuid
        End Get
        Set(ByVal Value As String)
            mClientGuid = Value
        End Set
    End Property
    Property WebGuid() As String
        Get
            Return mWebGuid
        End Get
        Set(ByVal Value As String)
            mWebGuid = Value
        End Set
    End Property
    Property UserName() As String
        Get
            Return mUserName
        End Get
        Set(ByVal Value As String)
            mUserName = Value
        End Set
    End Property
    '所连接的用户IP
    Property UserIPEP() As Net.IPEndPoint
        Get
            Return mUserIPEP
        End Get
        Set(ByVal Value As Net.IPEndPoint)
            mUserIPEP = Value
        End Set
    End Property
    Property UserTime() As Integer
        Get
            Return mUserTime
        End Get
        Set(ByVal Value As Integer)
            mUserTime = Value
        End Set
    End Property
    '登陆用户所在部门 0表示没有部门在根目录上
    Property DirectorPartID() As Integer
        Get
            Return mDirectorPartID
        End Get
        Set(ByVal Value As Integer)
            mDirectorPartID = Value
        End Set
    End Property
'用户ID
    Property UserID() As Long
        Get
            Return mUserID
        End Get
        Set(ByVal Value As Long)
            mUserID = Value
        End Set
    End Property
    '密码密文
    Property Password() As String
        Get
            Return mPassword
        End Get
        Set(ByVal Value As String)
            mPassword = Value
        End Set
    End Property
   '公匙
    Property PublicKeyXml() As String
        Get
            Return mPublicKeyXml
        End Get
        Set(ByVal Value As String)
            mPublicKeyXml = Value
        End Set
    End Property
End Class
''' <summary>
''' This is the object GetSoapByte serializes and VerifyWebSoap checks. SoapUserBinder matches this
''' class's full name, so renaming it or moving its namespace makes bytes written under the old name
''' fail verification.
''' </summary>
<Serializable()> _
Public Class ClsSoapUser '这是SOAP要传送的类
    ''' <summary>
    ''' BinaryFormatter writes fields by name, not properties, so renaming these fields changes the
    ''' serialized form that VerifyWebSoap reads.
    ''' </summary>
    Private mUserName As String
    Private mPassword As String
    ''' <summary>
    ''' This must equal the fixed name used in Commom for VerifyWebSoap to return True.
    ''' </summary>
    Property UserName() As String
        Get
            Return mUserName
        End Get
        Set(ByVal Value As String)
            mUserName = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored as given: Commom sets it to CompressString output, which is Base64 gzip text, and
    ''' VerifyWebSoap decompresses it before comparing.
    ''' </summary>
    Property Password() As String
        Get
            Return mPassword
        End Get
        Set(ByVal Value As String)
            mPassword = Value
        End Set
    End Property
End Class

''' <summary>
''' Classe contenant les infos d'un utilisateur
''' </summary>
<Serializable>
Public Class UsersClass
    Public Property NewUserID As Integer

    Public Property NewWinLogin As String

    Public Property NewUserName As String

    Public Property NewUserSurname As String

    ''' <summary>
    ''' Kept as its own value rather than built from the name and surname properties, so callers
    ''' must set it themselves.
    ''' </summary>
    Public Property NewUserNameAndSurname As String

    Public Property NewUserImagePath As String

    Public Property NewUserEmail As String

    Public Property NewUserFunction As String

    Public Property NewUserGroup As String

    Public Property NewUserAccountType As String

    Public Property NewUserFeature As String

    Public Property NewUserExperienceLevel As Integer

    ''' <summary>
    ''' A plain integer that stays 0 when never assigned, like NewUserID.
    ''' </summary>
    Public Property NewUserBossID As Integer
End Class

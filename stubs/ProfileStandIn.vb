' Stand-in for SQL Server's profile store behind SqlProfileProvider, which can't be had here: it
' keeps each user's profile properties as name/value rows in the app's SQLite database.
Public Class ProfileStandIn
    Inherits SqlProfileProvider

    Public Overrides Function GetPropertyValues(ByVal context As SettingsContext, ByVal properties As SettingsPropertyCollection) As SettingsPropertyValueCollection
        Dim values As New SettingsPropertyValueCollection
        Dim stored As DataTable = Db.Run("SELECT Name, Value FROM Profiles WHERE UserName = @p0", context("UserName"))
        stored.PrimaryKey = {stored.Columns("Name")}
        For Each prop As SettingsProperty In properties
            If prop.SerializeAs = SettingsSerializeAs.ProviderSpecific Then prop.SerializeAs = SettingsSerializeAs.String
            Dim value As New SettingsPropertyValue(prop)
            Dim row As DataRow = stored.Rows.Find(prop.Name)
            If row IsNot Nothing Then value.SerializedValue = row("Value")
            values.Add(value)
        Next
        Return values
    End Function

    Public Overrides Sub SetPropertyValues(ByVal context As SettingsContext, ByVal values As SettingsPropertyValueCollection)
        For Each value As SettingsPropertyValue In values
            If value.IsDirty Then Db.Run("INSERT OR REPLACE INTO Profiles (UserName, Name, Value) VALUES (@p0, @p1, @p2)", context("UserName"), value.Name, value.SerializedValue)
        Next
    End Sub
End Class

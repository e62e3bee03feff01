''' <summary>
''' One vehicle of the account as devices/list returns it. path is the vehicle's folder
''' "name (id)" below dir_talnotix; catid and catname are set from its device category.
''' </summary>
<Serializable()> Public Class Appliance
    Public Property id As String
    Public Property name As String
    Public Property path As String
    Public Property catid As Integer
    Public Property catname As String
End Class

''' <summary>
''' One device category as devicecategory/list returns it (JSON). catpath is the folder name
''' below GROUPOUT, built from name and catid.
''' </summary>
<Serializable(), System.Runtime.Serialization.DataContract()> Public Class DeviceCategoryList
    <System.Runtime.Serialization.DataMember> Public Property catid As Integer
    <System.Runtime.Serialization.DataMember> Public Property name As String
    Public Property catpath As String
End Class

''' <summary>
''' A file waiting on the gateway, with the fields of the JSON file list.
''' </summary>
Public Class Filelist_From_Gateway
    Inherits JSON_Return_Filelist
End Class

''' <summary>
''' A named value, e.g. one CSV column of a row.
''' </summary>
<Serializable()> Public Class cls_name_value
    Public Property name As String
    Public Property value As String
End Class

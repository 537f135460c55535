Namespace eBook.BusinessLayer

    ''' <summary>
    ''' Field type codes as the default books write them into FieldType ("6", "7", "44").
    ''' </summary>
    Public Enum FieldTypeEnum
        Texto = 6
        TextHelp = 7
        TextArea = 8
        RadioButton = 44
    End Enum

End Namespace

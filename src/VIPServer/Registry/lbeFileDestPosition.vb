' Destination location codes 0-8 for files, from AppFolder 0 to TemplateFiles 8.
Namespace VIPServer.Registry
    Public Enum lbeFileDestPosition
        AppFolder
        Menus
        MenusBak
        DB
        DB_udf
        Icons
        MyDocuments
        Resources
        TemplateFiles
    End Enum
End Namespace

Imports VIPCardLibrary.Enums

Namespace Sales.Order

End Namespace

' Declares only an empty remotable class, with no members of its own.
Option Strict On
Option Explicit On
Option Infer Off

Public Class EntidadGenerica : Inherits MarshalByRefObject
End Class

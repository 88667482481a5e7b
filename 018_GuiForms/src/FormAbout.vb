' Declares the public FormAbout class, which defines no members here.
Imports Generic.ServiceModule.Component
Imports Generic.Resources
Public Class FormAbout
End Class

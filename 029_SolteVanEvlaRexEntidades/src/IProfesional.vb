''' <summary>
''' A professional (an entity of Profesionales: a member architect or another technician) that
''' RegistroDocumental's FormAltaProfesional registers on a document.
''' </summary>
Public Interface IProfesional
    ''' <summary>Profesionales.Id_Profesional (the professional's entity).</summary>
    ReadOnly Property IdProfesional() As Integer
End Interface

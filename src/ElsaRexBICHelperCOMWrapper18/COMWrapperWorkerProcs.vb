Module COMWrapperWorkerProcs

  Enum eEvdaviaObjectType
    eReport = 1
    eFolder = 2
  End Enum

  ''' <summary>
  ''' A Nothing source yields an empty Collection, not Nothing. ObjectType picks the wrapper class.
  ''' Only eReport items get Code, SystemCode and ModuleCode, so those stay Nothing on folders; they
  ''' also get their Description when IncludeDescriptionProperty is True.
  ''' </summary>
  Public Function GetVB6CollectionFromEvdaviaCollection(ByRef EvdaviaCollection As Object, ByVal ObjectType As eEvdaviaObjectType, Optional ByVal IncludeDescriptionProperty As Boolean = False) As Collection

    Dim lobjNewCollection As New Collection
    Dim lobjEvdaviaBaseObject
    Dim lobjNewObject As EvdaviaObject

    If Not EvdaviaCollection Is Nothing Then

      For Each lobjEvdaviaBaseObject In EvdaviaCollection

        If ObjectType = eEvdaviaObjectType.eFolder Then
          lobjNewObject = New Folder
        ElseIf ObjectType = eEvdaviaObjectType.eReport Then
          lobjNewObject = New Report
        Else
          lobjNewObject = New EvdaviaObject
        End If

        lobjNewObject.id = lobjEvdaviaBaseObject.ID
        lobjNewObject.Name = lobjEvdaviaBaseObject.Name

        If ObjectType = eEvdaviaObjectType.eReport Then
          ' The cast fails if an item does not implement IReport. Pass eReport only for report
          ' collections.
          With CType(lobjEvdaviaBaseObject, Evdavia.NET.Interfaces.IReport)
            lobjNewObject.Code = .Code
            lobjNewObject.SystemCode = .SystemCode
            lobjNewObject.ModuleCode = .MuduleCode
            If IncludeDescriptionProperty Then CType(lobjNewObject, Report).Description = .Description
          End With
        End If

        ' Kept so Report.Run and Folder.Reports can reach the SDK item.
        lobjNewObject.BaseObject = lobjEvdaviaBaseObject

        lobjNewCollection.Add(lobjNewObject)

      Next

    End If

    GetVB6CollectionFromEvdaviaCollection = lobjNewCollection

  End Function

End Module

' Enums that the modules and forms use and the project's files do not declare.

''' <summary>Licence types shown by LicenseInfoForm; the values of modLMInterface's licence constants.</summary>
Public Enum eLicType
    TRIAL = TrialLicense
    COMMUTER = CommuterLicense
End Enum

''' <summary>Line object types as CheckLineType and FindLineTypeFromPtsArray give them.</summary>
Public Enum eLineObjType
    Column = 1
    Beam = 2
    Brace = 3
End Enum

''' <summary>The line types of the exchange file's lines (rvtLines.LineType).</summary>
Public Enum LineType
    Column = 1
    Beam = 2
    Brace = 3
End Enum

Public Enum eLineType
    linetypeColumn = 1
End Enum

''' <summary>Material behaviour: 0 is isotropic, as STRUCTURAL_MATERIAL_TYPE_PARAM is read.</summary>
Public Enum eMaterialBehavior
    Isotropic = 0
End Enum

''' <summary>
''' The point-load parameters that the update import reads and writes as BuiltInParameter values.
''' Their values lie outside those the host's BuiltInParameter names elsewhere in the project, but
''' for the load case, which is LOAD_CASE_ID's.
''' </summary>
Public Enum BuiltInParameterPointLoad
    STRUCTURAL_LOAD_TAG_PARAM = -1015083 ' the load tag that modImport.4 reads from line and area loads
    STRUCTURAL_LOAD_FORCE_X = -1010002
    STRUCTURAL_LOAD_FORCE_Y = -1010003
    STRUCTURAL_LOAD_FORCE_Z = -1010004
    STRUCTURAL_LOAD_MOMENT_X = -1010005
    STRUCTURAL_LOAD_MOMENT_Y = -1010006
    STRUCTURAL_LOAD_MOMENT_Z = -1010007
    INSTANCE_STRUCT_USAGE_PARAM = -1015000 ' the load's load case: the number the creation sets it by, LOAD_CASE_ID
End Enum

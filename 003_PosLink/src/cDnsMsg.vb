''' <summary>
''' Enums for DNS message fields: class and type members carry explicit protocol codes such as MX =
''' 15, while ReturnCode counts from 0 and Opcode spans 0 to 15, a four-bit header field.
''' </summary>
Public Enum DnsClass
    None = 0
    [IN] = 1
    CS = 2
    CH = 3
    HS = 4
End Enum

Public Enum DnsType
    None = 0
    ANAME = 1
    NS = 2
    SOA = 6
    MX = 15
End Enum

Public Enum ReturnCode
    Success
    FormatError
    ServerFailure
    NameError
    NotImplemented
    Refused
    Other
End Enum

Public Enum Opcode
    StandardQuery
    InverseQuerty
    StatusRequest
    Reserverd3
    Reserverd4
    Reserverd5
    Reserverd6
    Reserverd7
    Reserverd8
    Reserverd9
    Reserverd10
    Reserverd11
    Reserverd12
    Reserverd13
    Reserverd14
    Reserverd15
End Enum

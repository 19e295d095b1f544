' Enumerates two trial limit kinds: elapsed days or runtime minutes.
Namespace Licensing
Friend Enum TrialLimit
    Trial_Days = 0
    Runtime_Minutes = 1
End Enum
End Namespace

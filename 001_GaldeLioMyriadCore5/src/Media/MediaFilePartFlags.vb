' Each member, None included, occupies its own bit, so parts can be combined with Or.
Namespace Media

    <Flags()> Public Enum MediaFilePartFlags
        None = 1
        Start = 2
        [End] = 4
        Full = 8
    End Enum

End Namespace

' Point spending policy codes: refuse the sale (0) or allow point overdraft (1).
Namespace Enums
Public Enum lbeScoreConsumeMode As Byte
    不准消费
    积分透支
End Enum
End Namespace

' Three place form layouts: one record or several, with labels embedded or in a header.
Namespace Hints
Public Enum PlaceFormStyle
    SingleRecordEmbeddedLabels = 0
    MultipleRecordsEmbeddedLabels = 1
    MultipleRecordsHeaderLabels = 2
End Enum
End Namespace

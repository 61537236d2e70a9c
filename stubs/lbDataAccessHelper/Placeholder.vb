' Replacement of the maker's framework assembly lbDataAccessHelper (not served by any registry).
Namespace lbDataAccessHelper
End Namespace

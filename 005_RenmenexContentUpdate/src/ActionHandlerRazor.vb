Imports Newtonsoft.Json
Imports Renmenex.Utility

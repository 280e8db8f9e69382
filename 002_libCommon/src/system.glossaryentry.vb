Imports Svg

''' <summary>
''' Declares no members, so its instances hold no state.
''' </summary>
Public Class classClassWithImage
    'a place to store properties about a class to include in the helpscreen system when this class appears in a list
    'includes path to image and phrase to use in title

    'an example of listed classes include:
    'classification conceptEntry
    'term helpList
    'term classification
    'classification conceptClassification


End Class

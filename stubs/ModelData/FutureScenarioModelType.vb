' Stand-in for the core model library: the model family of the future climate scenarios.
Public Enum FutureScenarioModelType
    ipcc
    ClimateFit
    Mosaic
End Enum

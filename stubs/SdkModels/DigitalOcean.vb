' Stand-in for the DigitalOcean API client's Droplet response that GaldetecData names: empty class, only the name used.
Namespace DigitalOcean.API.Models.Responses
Public Class Droplet
End Class
End Namespace

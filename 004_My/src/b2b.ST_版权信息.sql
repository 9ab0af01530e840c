SELECT TOP 1 * FROM Asean_config

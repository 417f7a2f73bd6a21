<!DOCTYPE html>
<html>
<head><title>TLS error</title></head>
<body>
    <h2>Secure connection failed</h2>
    <p>The reporting API could not be reached over a secure (TLS 1.2) connection.</p>
</body>
</html>

<!DOCTYPE html>
<html>
<head><title>Access denied</title></head>
<body>
    <h2>Access denied</h2>
    <p>Only a Security Administrator with the reporting role can view reports.</p>
</body>
</html>

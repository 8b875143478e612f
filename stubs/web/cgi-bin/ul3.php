<?php
// Stand-in: the vendor's exam upload for a professional (ul3.php?email=sender). Stores the file under AMDDB/exams/<file name>.
$f = $_FILES['file'] ?? null;
$name = $f ? basename($f['name']) : '';
if (!$f || $f['error'] !== UPLOAD_ERR_OK || $name === '' || $name[0] === '.' || !isset($_GET['email'])) { echo "false"; exit; }
echo move_uploaded_file($f['tmp_name'], $_SERVER['STUB_WWW'] . '/AMDDB/exams/' . $name) ? "ok" : "false";

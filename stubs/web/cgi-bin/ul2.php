<?php
// Stand-in: the vendor's public-key upload (ul2.php). Stores the uploaded key under AMDDB/pubkeys/<mail address> ("_at_" read as "@").
$f = $_FILES['file'] ?? null;
$name = $f ? str_replace('_at_', '@', basename($f['name'])) : '';
if (!$f || $f['error'] !== UPLOAD_ERR_OK || $name === '' || $name[0] === '.') { echo "false"; exit; }
echo move_uploaded_file($f['tmp_name'], $_SERVER['STUB_WWW'] . '/AMDDB/pubkeys/' . $name) ? "ok" : "false";

; Script JAWS de App

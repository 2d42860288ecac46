#!/usr/bin/env bash
# Writes a .resx whose images and icons are the blank placeholders of this folder (ResXFileRef).
# mkresx OUT PLACEHOLDER_DIR_REL name:kind ...   kind = icon | image | string
out=$1; rel=$2; shift 2
{
echo '<?xml version="1.0" encoding="utf-8"?>'
echo '<root>'
echo '  <resheader name="resmimetype"><value>text/microsoft-resx</value></resheader>'
echo '  <resheader name="version"><value>2.0</value></resheader>'
echo '  <resheader name="reader"><value>System.Resources.ResXResourceReader, System.Windows.Forms, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089</value></resheader>'
echo '  <resheader name="writer"><value>System.Resources.ResXResourceWriter, System.Windows.Forms, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089</value></resheader>'
echo '  <assembly alias="System.Windows.Forms" name="System.Windows.Forms, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089" />'
for e in "$@"; do
  n=${e%%:*}; k=${e#*:}
  case $k in
    icon) echo "  <data name=\"$n\" type=\"System.Resources.ResXFileRef, System.Windows.Forms\"><value>$rel/blank.ico;System.Drawing.Icon, System.Drawing, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a</value></data>";;
    image) echo "  <data name=\"$n\" type=\"System.Resources.ResXFileRef, System.Windows.Forms\"><value>$rel/blank.png;System.Drawing.Bitmap, System.Drawing, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a</value></data>";;
    string) echo "  <data name=\"$n\" xml:space=\"preserve\"><value></value></data>";;
  esac
done
echo '</root>'
} > "$out"

#!/usr/bin/env bash
# Writes the My.Resources module (My Project/Resources.Designer.vb) for the given resources.
# mkresdesigner OUT BASENAME name:kind ...   kind = image | string | icon
out=$1; base=$2; shift 2
{
cat <<HDR
'------------------------------------------------------------------------------
' Strongly typed access to My Project/Resources.resx (what the resource designer generates).
'------------------------------------------------------------------------------
Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("$base", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
HDR
for e in "$@"; do
  n=${e%%:*}; k=${e#*:}
  echo
  case $k in
    image) echo "        Friend ReadOnly Property $n() As Global.System.Drawing.Bitmap"
           echo "            Get"
           echo "                Return CType(ResourceManager.GetObject(\"$n\", Culture), Global.System.Drawing.Bitmap)";;
    icon)  echo "        Friend ReadOnly Property $n() As Global.System.Drawing.Icon"
           echo "            Get"
           echo "                Return CType(ResourceManager.GetObject(\"$n\", Culture), Global.System.Drawing.Icon)";;
    string) echo "        Friend ReadOnly Property $n() As String"
           echo "            Get"
           echo "                Return ResourceManager.GetString(\"$n\", Culture)";;
  esac
  echo "            End Get"
  echo "        End Property"
done
echo "    End Module"
echo "End Namespace"
} > "$out"

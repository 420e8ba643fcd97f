#!/usr/bin/env bash
# Builds the stand-in assemblies and the module, then assembles the example site in .site/www:
# the stand-in site, src/ under DesktopModules/DreamSlider, the assemblies in bin/ and npm scripts.
set -euo pipefail
cd "$(dirname "$0")"
R=$PWD/.site; W=$R/www; M=$W/DesktopModules/DreamSlider
[ -d node_modules ] || npm install --no-audit --no-fund
for p in Microsoft.ApplicationBlocks.Data DotNetNuke DotNetNuke.Web; do
  dotnet build -nologo -v q -c Release "stubs/$p/$p.vbproj" -o stubs/bin
done
dotnet build -nologo -v q -c Release src/DotNetNukeModulesDreamSlider.vbproj -o "$R/build"
mkdir -p "$W/bin" "$M"
rsync -a --exclude '*.vb' --exclude '*.vbproj' --exclude bin/ --exclude obj/ src/ "$M/"
rsync -a stubs/site/ "$W/"
sed -i "s/@DB_PORT@/${DB_PORT:-3307}/" "$W/web.config"
cp -f "$R"/build/*.dll "$W/bin/"
# npm packages and script stand-ins
install -D node_modules/jquery/jquery.min.js "$W/Resources/Shared/Scripts/jquery/jquery.min.js"
mkdir -p "$M/Resources/MediaPlayer" "$M/Resources/Uploadify"
sed 's/module\.exports=swfobject;//' node_modules/swfobject/index.js > "$M/Resources/MediaPlayer/swfobject.js"
install -D stubs/scripts/jquery.poshytip.min.js "$M/Resources/Tooltip/js/jquery.poshytip.min.js"
install -D stubs/scripts/jquery.corner.js "$M/Resources/Corners/jquery.corner.js"
install -D node_modules/@eastdesire/jscolor/jscolor.min.js "$M/Resources/ColorPicker/jscolor.min.js"
install -D stubs/scripts/jquery.poshytip.min.js "$M/UI/Controls/LabelControl/jquery.poshytip.min.js"
install -D stubs/scripts/jquery.uploadify.js "$M/Resources/Uploadify/jquery.uploadify.js"
cp "$M/Resources/MediaPlayer/swfobject.js" "$M/Resources/Uploadify/swfobject.js"
install -D stubs/scripts/uploadify.css "$M/Resources/Uploadify/uploadify.css"
install -D -t "$M/Resources/Jcrop" node_modules/jcrop-0.9.12/js/jquery.Jcrop.min.js node_modules/jcrop-0.9.12/css/jquery.Jcrop.min.css node_modules/jcrop-0.9.12/css/Jcrop.gif
install -D -t "$M/Resources/jQueryUI" node_modules/jquery-ui-dist/jquery-ui.min.js node_modules/jquery-ui-dist/jquery-ui.min.css
install -D -t "$M/Resources/jQueryUI/images" node_modules/jquery-ui-dist/images/*
echo "site assembled in $W"

#!/usr/bin/env bash
# Builds the SQL Server stand-in (into artifacts/sqlserver), then every project of build.proj in two passes:
#  1. reference pass into artifacts/ref (rounds until nothing changes; seeds start the cycles),
#  2. full pass into artifacts/bin against those reference assemblies.
# Exits non-zero when a listed project fails its pass; the errors are in artifacts/logs.
set -u
cd "$(dirname "$0")"
A=artifacts; L=$A/logs; mkdir -p $A/ref $A/bin $L
MSB="dotnet msbuild build.proj -nologo -nodeReuse:false -m -v:m"
$MSB -t:ListProjects -p:ResultFile=$PWD/$L/projects.txt -p:SeedFile=$PWD/$L/seeds.txt >/dev/null || exit 1
dotnet build stubs/sqlserver/SqlServerStandIn.csproj -nologo -nodeReuse:false -v:m -p:BuildPass=full > $L/tools.log 2>&1 || { grep -E "error" $L/tools.log | sort -u | head -40; exit 1; }
$MSB -t:Restore > $L/restore.log 2>&1 || { grep -E "error" $L/restore.log | sort -u | head -40; exit 1; }

# seeds: an assembly of the C# part's name with the empty types the VB part's declarations name
while IFS='|' read -r name types; do
  [ -n "$name" ] && [ ! -f "$A/ref/$name.dll" ] || continue
  d=$A/seed/$name; mkdir -p $d
  { for t in ${types//;/ }; do echo "namespace ${t%.*} { public class ${t##*.} {} }"; done; } > $d/Seed.cs
  printf '<Project Sdk="Microsoft.NET.Sdk"><PropertyGroup><AssemblyName>%s</AssemblyName></PropertyGroup></Project>\n' "$name" > $d/$name.csproj
  dotnet build $d/$name.csproj -nologo -v:q -p:BuildPass=ref > $L/seed-$name.log 2>&1 || { cat $L/seed-$name.log; exit 1; }
done < $L/seeds.txt

state() { ls $L/ok-ref; md5sum $A/ref/*.dll 2>/dev/null; }
prev=""
for round in 1 2 3 4 5 6 7 8; do
  rm -rf $L/ok-ref; mkdir -p $L/ok-ref
  $MSB -t:RefPass -p:BuildMarks=$PWD/$L/ok-ref > $L/ref-round$round.log 2>&1
  now=$(state)
  [ "$now" = "$prev" ] && break
  prev=$now
done
# a project that read another's reference assembly while the parallel round rewrote it fails at random: a serial round settles it
if [ $(ls $L/ok-ref | wc -l) -lt $(wc -l < $L/projects.txt) ]; then
  round=serial; rm -rf $L/ok-ref; mkdir -p $L/ok-ref
  $MSB -m:1 -t:RefPass -p:BuildMarks=$PWD/$L/ok-ref > $L/ref-round$round.log 2>&1
fi
fail=0
while IFS='|' read -r full proj; do
  [ -f $L/ok-ref/${proj//\//_} ] && continue
  echo "REFERENCE PASS FAILED: $proj"; fail=1
  grep -E "error (CS|BC)" $L/ref-round$round.log | grep -F "[$proj" | sort -u | head -20
done < $L/projects.txt

rm -rf $L/ok-full; mkdir -p $L/ok-full
$MSB -t:FullPass -p:BuildMarks=$PWD/$L/ok-full > $L/full.log 2>&1
while IFS='|' read -r full proj; do
  [ "$full" = "false" ] && continue
  [ -f $L/ok-full/${proj//\//_} ] && continue
  echo "FULL PASS FAILED: $proj"; fail=1
  grep -E "error (CS|BC)" $L/full.log | grep -F "[$proj" | sort -u | head -20
done < $L/projects.txt
[ $fail = 0 ] && echo "build: $(wc -l < $L/projects.txt) projects, reference and full pass done"
exit $fail

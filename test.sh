#!/bin/bash
# Builds everything, starts each part as README says, and runs all the tests against them.
set -e
cd "$(dirname "$0")"
dotnet build UploadCenter.slnx
trap 'kill $(jobs -p) 2>/dev/null; wait' EXIT
./start.sh 001_UploadCenter 8081 &
./start.sh 002_CSUploadCenter 8082 &
./start.sh 003_VBUploadCenter 8083 &
for port in 8081 8082 8083; do
  for i in $(seq 120); do curl -sf -o /dev/null http://127.0.0.1:$port/Default.aspx && break; sleep 1; done
done
dotnet test UploadCenter.slnx --no-build
